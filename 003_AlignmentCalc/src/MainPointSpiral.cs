/*
 * Turns one alignment spiral into a main point with a name, station, coordinates and, except at
 * the end point, geometry. Index 0 names the begin point and -1 the end point, which reads end
 * values instead of start values. The static helpers advance a spiral counter by which radii are
 * infinite.
 */
using Autodesk.Civil;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.DatabaseServices.Styles;

namespace AlignmentCalc
{
    internal class MainPointSpiral : MainPoint
    {
        public MainPointSpiral(dynamic alignSpiral, int index, double stationIndexIncrement, StationEquationCollection stationEquationCol)
        {
            // Left-turning spirals get -1, so the radii and A carry the turn side as their sign.
            double num = alignSpiral.Direction == SpiralDirectionType.DirectionLeft ? -1 : 1;
            double num2 = 57.2958;

            // Example: index 3 with RadiusIn infinite and RadiusOut 300 gives "KA3-1"; the reverse
            // gives "KE3-2".
            name = (index == 0) ? "BP" : ((index == -1) ? "EP" : ((!(alignSpiral.RadiusIn > alignSpiral.RadiusOut)) ? string.Format("KE{0}-2", index) : string.Format("KA{0}-1", index)));
            station = FormatStation(index == -1 ? alignSpiral.EndStation : alignSpiral.StartStation, stationIndexIncrement, stationEquationCol);
            accumStation = (index != -1) ? alignSpiral.StartStation : alignSpiral.EndStation;
            // pointX takes the point's Y and pointY its X.
            pointX = ((index != -1) ? alignSpiral.StartPoint : alignSpiral.EndPoint).Y;
            pointY = ((index != -1) ? alignSpiral.StartPoint : alignSpiral.EndPoint).X;
            if (index != -1)
            {
                direction = alignSpiral.StartDirection * num2;
                length = alignSpiral.Length;
                radiusIn = alignSpiral.RadiusIn * num;
                radiusOut = alignSpiral.RadiusOut * num;
                aValue = alignSpiral.A * num;
            }
        }

        public static int GetSpiralIndexBeforeAdd(dynamic alignSpiral, int spiralIndex)
        {
            // Counts one more only when both radii are finite.
            if (alignSpiral.RadiusIn != double.PositiveInfinity && alignSpiral.RadiusIn != double.NegativeInfinity
                && (alignSpiral.RadiusOut != double.PositiveInfinity && alignSpiral.RadiusOut != double.NegativeInfinity))
            {
                return spiralIndex + 1;
            }
            return spiralIndex;
        }

        public static int GetSpiralIndexAfterAdd(dynamic alignSpiral, int spiralIndex)
        {
            // Counts one more when the spiral ends at infinite radius.
            if (alignSpiral.RadiusOut == double.PositiveInfinity || alignSpiral.RadiusOut == double.NegativeInfinity)
            {
                return spiralIndex + 1;
            }
            return spiralIndex;
        }
    }
}
