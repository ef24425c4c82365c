/*
 * Provides shared helpers for alignment points. They turn stations into "sta+ind" text and back,
 * take bearings and lengths between two coordinate pairs, and convert packed degree-minute-second
 * angles according to the active Civil 3D document's settings. EachPoint holds the helpers as
 * protected members, and MainPoint adds public fields for one point's data. The helpers keep no
 * state of their own, but ConvertAngleUnit reads the active document, so a Civil document must be
 * open when it runs.
 */
using Autodesk.Civil;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.Settings;
using System;
using System.Windows;

namespace AlignmentCalc
{
    internal abstract class EachPoint
    {
        /// <summary>
        /// Formats a raw station after applying any station equations it lies past, prefixing "#"
        /// when the equation maps it below that equation's StationBack.
        /// </summary>
        private protected string FormatStation(double station, double stationIndexIncrement, StationEquationCollection stationEquationCol)
        {
            double tempStation = station;
            string f = "";
            foreach (StationEquation eachStationEqu in stationEquationCol)
            {
                // The loop stops at the first equation beyond the station, so it expects equations
                // in increasing RawStationBack order; the last equation passed decides
                // tempStation.
                if (station < eachStationEqu.RawStationBack) break;
                tempStation = station + eachStationEqu.StationAhead - eachStationEqu.RawStationBack;
                // f is never reset, so once a passed equation sets "#", the prefix stays even if
                // later equations would not set it.
                if (tempStation < eachStationEqu.StationBack)
                    f = "#";
            }
            // With tempStation 1234.5 and increment 1000, sta is 1 and ind 234.5, giving
            // "1+234.500000"; rounding to six places matches the format's six decimals.
            double sta = Math.Floor(tempStation / stationIndexIncrement);
            double ind = Math.Round(tempStation % stationIndexIncrement, 6);
            return $"{f}{sta}+{ind:00.000000}";
        }

#pragma warning disable IDE0060 // 移除未使用的參數
        /// <summary>
        /// Same formatting with no station equations, so the raw station is split directly.
        /// </summary>
        private protected string FormatStation(double station, double stationIndexIncrement)
        {
            double sta = Math.Floor(station / stationIndexIncrement);
            double ind = Math.Round(station % stationIndexIncrement, 6);
            return $"{sta}+{ind:00.000000}";
        }
#pragma warning restore IDE0060 // 移除未使用的參數

        /// <summary>
        /// Reverses the plain "sta+ind" text: "12+34.5" with increment 100 gives 12 * 100 + 34.5 =
        /// 1234.5.
        /// </summary>
        private protected double DeformatStation(string station, double stationIndexIncrement)
        {
            // Will be used at "Grid" alignments to prevent the retardation on reading huge quantity of texts
            double sta = Convert.ToDouble(station.Split('+')[0]);
            double ind = Convert.ToDouble(station.Split('+')[1]);
            return sta * stationIndexIncrement + ind;
        }

        private protected double CalculateDirection(double startPointX, double startPointY, double endPointX, double endPointY)
        {
            // 20200818 Insert reference link:
            // https://stackoverflow.com/questions/6634387/get-the-angle-in-degrees-between-two-vectors-including-the-direction/39451773

            // To calculate "AngleFromNAxis" Instead, to meet the CACL's compare style
            Vector vec1 = new Vector(endPointX - startPointX, endPointY - startPointY);
            // AngleBetween is signed and counterclockwise from north, so negating it gives a
            // clockwise bearing; east (1,0) yields -90, negated to 90, and west yields -90,
            // shifted to 270.
            double dir = Vector.AngleBetween(new Vector(0, 1), vec1) * -1;
            if (dir < 0) return dir + 360;
            else return dir;
        }

        /// <summary>
        /// Straight-line distance between the two points.
        /// </summary>
        private protected double CalculateLength(double startPointX, double startPointY, double endPointX, double endPointY)
        {
            var vec1 = new Vector(endPointX - startPointX, endPointY - startPointY);
            return vec1.Length;
        }

        /// <summary>
        /// Warns when the drawing or LandXML angle settings look mismatched, then decodes the angle
        /// only for the Gradians display with DegreesDmsSeconds export; otherwise it returns the
        /// angle unchanged.
        /// </summary>
        private protected double ConvertAngleUnit(double angle)
        {
            #region <Necessary information>::Limitation
            CivilDocument civDoc = CivilApplication.ActiveDocument;
            AngleFormatType dmsDisplay = civDoc.Settings.DrawingSettings.AmbientSettings.Angle.Format.Value;
            /* Reference type contents:
            ├AlignmentAngleFormatType 彎弧轉角格式
            │    └AlignmentAngleFormatType.AngleInDegrees 度、分、秒
            ├AngleFormatType 一般角度格式 Drawing Format Settings
            │    ├AngleFormatType.DegreesDecimalMinutes 度－十進位分
            │    ├AngleFormatType.DegreesDecimalSeconds 度－十進位秒
            │    ├AngleFormatType.DegreesDecimalSeconds1 度－十進制秒(1位小數)
            │    ├AngleFormatType.DegreesDecimalSeconds2 度－十進制秒(2位小數)
            │    ├AngleFormatType.DegreesDecimalSeconds3 度－十進制秒(3位小數)
            │    ├AngleFormatType.DegreesMinutesSeconds 度－分，秒
            │    ├AngleFormatType.DegreesMinutesSeconds0 度－分，整秒
            │    ├AngleFormatType.DegreesMinutesSeconds00 度、分、秒(秒到小數後兩位)
            │    ├AngleFormatType.DegreesMinutesSeconds00Suffix 度、分、秒(秒到小數後兩位) ° ' "
            │    └AngleFormatType.Gradians
            └LandXMLAngularUnits 傳輸資料格式 LandXML import/export Settings
                 ├LandXMLAngularUnits.DegreesDmsSeconds 度分秒 *
                 ├LandXMLAngularUnits.DegreesDecimal 度-十進位
                 ├LandXMLAngularUnits.Gradians 公制
                 └LandXMLAngularUnits.Radians 弧度 **
             */
            LandXMLAngularUnits dataFormate = civDoc.Settings.LandXMLSettings.Export.Data.AngleDirectionFormat;

            // 讓資料不會發生有單位異常時的特別警示手段
            if (dmsDisplay == AngleFormatType.DegreesMinutesSeconds00 || dmsDisplay == AngleFormatType.DegreesMinutesSeconds00Suffix)
                _Utils.IO.UrgeImportWithCorrectAngularUnits();
            if (dataFormate == LandXMLAngularUnits.DegreesDecimal || dataFormate == LandXMLAngularUnits.Radians || dataFormate == LandXMLAngularUnits.Gradians)
                _Utils.IO.UrgeExportWithCorrectAngularUnits();
            #endregion

            #region <If it meets the criteria of mentioned-problems, then convert the unit like S-to-Decimal>
            if (dmsDisplay == AngleFormatType.Gradians && dataFormate == LandXMLAngularUnits.DegreesDmsSeconds)
            {
                // The angle is read as packed D.MMSS; each value is rounded to six places before
                // the floor so that float error such as 12.2999999 does not drop a digit.
                double degree = Math.Floor(Math.Round(angle, 6));
                double mint = Math.Floor(Math.Round(angle * 100, 6)) * 0.01 - degree;
                double sec = Math.Floor(Math.Round(angle * 1e4, 6)) * 0.0001 - degree - mint;
                // For 12.3045: degree 12, mint 0.30, sec 0.0045, giving 12 + 0.5 + 0.0125 =
                // 12.5125 degrees; digits past four decimals are discarded.
                return degree + mint / (60 * 0.01) + sec / (60 * 60 * 0.0001);
            }
            #endregion

            // Else, return the input value back
            return angle;
        }
    }

    /// <summary>
    /// Holds one alignment point's identity, station and coordinates, and inherits the formatting
    /// and geometry helpers.
    /// </summary>
    internal abstract class MainPoint : EachPoint
    {
        public string name;
        public string station;
        public double accumStation;
        public double pointX;
        public double pointY;
        /// <summary>
        /// These values are nullable, so a point may carry no direction, length, radius or aValue.
        /// </summary>
        public double? direction;
        public double? length;
        public double? radiusIn;
        public double? radiusOut;
        public double? aValue;
    }
}
