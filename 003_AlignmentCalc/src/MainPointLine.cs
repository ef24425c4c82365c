using Autodesk.Civil.DatabaseServices;

namespace AlignmentCalc
{
    internal class MainPointLine : MainPoint
    {
        public MainPointLine(dynamic alignLine, int index, int spiralIndex, double stationIndexIncrement, StationEquationCollection stationEquationCol)
        {
            double num2 = 57.2958;

            // Index 0 marks the begin point and -1 the end point. Otherwise the tangent starts where
            // the curve before it ends: the end of a clothoid (KA{n}-2) when every tangent so far
            // followed a closed spiral group, else the end of a circular curve (EC{n}).
            name = (index == 0) ? "BP" : ((index == -1) ? "EP" : ((spiralIndex == index) ? string.Format("KA{0}-2", spiralIndex - 1) : string.Format("EC{0}", index - 1)));
            station = FormatStation(index == -1 ? alignLine.EndStation : alignLine.StartStation, stationIndexIncrement, stationEquationCol);
            accumStation = (index != -1) ? alignLine.StartStation : alignLine.EndStation;
            // North goes into pointX and east into pointY.
            pointX = ((index != -1) ? alignLine.StartPoint : alignLine.EndPoint).Y;
            pointY = ((index != -1) ? alignLine.StartPoint : alignLine.EndPoint).X;
            // End-point rows record only station and coordinates. A tangent has no radius.
            if (index != -1)
            {
                // Converts radians to degrees.
                direction = alignLine.Direction * num2;
                length = alignLine.Length;
            }
        }
    }
}
