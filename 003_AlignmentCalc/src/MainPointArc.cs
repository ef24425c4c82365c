using Autodesk.Civil.DatabaseServices;

namespace AlignmentCalc
{
    internal class MainPointArc : MainPoint
    {
        public MainPointArc(dynamic alignArc, int index, double stationIndexIncrement, StationEquationCollection stationEquationCol)
        {
            // Left turns give -1, so the radius carries the turn direction as a sign.
            double num = alignArc.Clockwise ? 1 : -1;
            double num2 = 57.2958;

            // Index 0 marks the begin point and -1 the end point. An arc inside a spiral group
            // starts where its entering clothoid ends (KE{n}-1); an arc of its own begins a
            // circular curve (BC{n}).
            name = (index == 0) ? "BP" : ((index == -1) ? "EP" : ((alignArc.GetType().Name == "AlignmentSubEntityArc") ? string.Format("KE{0}-1", index) : string.Format("BC{0}", index)));
            station = FormatStation(index == -1 ? alignArc.EndStation : alignArc.StartStation, stationIndexIncrement, stationEquationCol);
            accumStation = (index != -1) ? alignArc.StartStation : alignArc.EndStation;
            // North goes into pointX and east into pointY.
            pointX = ((index != -1) ? alignArc.StartPoint : alignArc.EndPoint).Y;
            pointY = ((index != -1) ? alignArc.StartPoint : alignArc.EndPoint).X;
            // End-point rows record only station and coordinates.
            if (index != -1)
            {
                // Converts radians to degrees.
                direction = alignArc.StartDirection * num2;
                length = alignArc.Length;
                radiusIn = alignArc.Radius * num;
                radiusOut = alignArc.Radius * num;
            }
        }
    }
}
