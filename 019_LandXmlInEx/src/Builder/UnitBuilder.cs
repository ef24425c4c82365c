/*
 * Applies unit choices read from XML attributes to the ambient drawing settings of the active
 * Civil document. Each unit argument is either null, which skips that setting, or an XAttribute
 * whose text is compared, ignoring case, with a few recognised spellings. A value that matches
 * none of them leaves the drawing's current setting as it was. The steps run in a fixed order
 * (area, distance, volume, pressure, angle, direction), and each writes a different ambient
 * setting, so no step overwrites another.
 */
using Autodesk.Civil;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DataShortcuts;
using Autodesk.Civil.Land;
using Autodesk.Civil.Settings;
using Autodesk.Civil.Settings.SettingsAmbient;

namespace LandXmlInEx.Builder
{
    /// <summary>
    /// 以Settings为主的xml导入导出
    /// </summary>
    public class UnitBuilder : Builder<UnitBuilder>
    {

        /// <summary>
        /// 创建Setting
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="areaUnit">面积</param>
        /// <param name="linearUnit">线形</param>
        /// <param name="volumeUnit">容积</param>
        /// <param name="temperatureUnit">温度</param>
        /// <param name="pressureUnit">压力</param>
        /// <param name="angularUnit">角度</param>
        /// <param name="directionUnit">方向</param>
        public void Build(DBProvider provider, object areaUnit, object linearUnit, object volumeUnit, object temperatureUnit, object pressureUnit, object angularUnit, object directionUnit)
        {
            // Writes go to whichever Civil document is active when Build is called, so a document
            // must be open.
            var civdoc = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument;
            SettingsDrawing drawingSettings = civdoc.Settings.DrawingSettings;

            // Only "squareMeter" is recognised: "SquareMeter" sets square meters, while
            // "squareFoot" leaves the area unit unchanged.
            if (areaUnit != null)
            {
                string unitStr = getValue(areaUnit);
                if (string.Compare(unitStr, "squareMeter", ignoreCase: true) == 0)
                {
                    drawingSettings.AmbientSettings.Area.Unit.Value = Autodesk.Civil.AreaUnitType.SquareMeters;
                }

            }

            // Only "meter" changes the distance unit; any other linear unit keeps the drawing's
            // existing setting.
            if (linearUnit != null)
            {
                string unitStr = getValue(linearUnit);
                if (string.Compare(unitStr, "meter", ignoreCase: true) == 0)
                {
                    drawingSettings.AmbientSettings.Distance.Unit.Value = Autodesk.Civil.LinearUnitType.Meters;
                }
            }
            // Only "cubicMeter" is recognised; other volume units leave the setting untouched.
            if (volumeUnit != null)
            {
                string unitStr = getValue(volumeUnit);
                if (string.Compare(unitStr, "cubicMeter", ignoreCase: true) == 0)
                {
                    drawingSettings.AmbientSettings.Volume.Unit.Value = Autodesk.Civil.VolumeUnitType.CubicMeters;
                }
            }
            // Because case is ignored, "hPa" and "HPA" both select hectopascals.
            if (pressureUnit != null)
            {
                string unitStr = getValue(pressureUnit);
                if (string.Compare(unitStr, "HPA", ignoreCase: true) == 0)
                {
                    drawingSettings.AmbientSettings.Pressure.Unit.Value = Autodesk.Civil.PressureUnitType.HPA;
                }

            }
            // Four spellings are handled. "radians" and "grads" set only the unit and keep the
            // current display format. Both decimal forms set the decimal-degree unit and also set
            // the format.
            if (angularUnit != null)
            {
                //1.Angular Unit – determines the coordinate geometry (COGO) unit shown for angular data, like station and offset information.
                //2.Direction Unit – determines the coordinate geometry (COGO) unit shown for direction data, like bearings and azimuths.
                SettingsAmbientSettings ambientSettings = drawingSettings.AmbientSettings;
                string unitStr = getValue(angularUnit);

                if (string.Compare(unitStr, "radians", ignoreCase: true) == 0)
                {
                    ambientSettings.Angle.Unit.Value = Autodesk.Civil.AngleUnitType.Radian;
                }
                else if (string.Compare(unitStr, "grads", ignoreCase: true) == 0)
                {
                    ambientSettings.Angle.Unit.Value = AngleUnitType.Gradian;
                }
                else if (string.Compare(unitStr, "decimal degrees", ignoreCase: true) == 0)
                {
                    // Unit and format are both set so that a format left at
                    // degrees-minutes-seconds by an earlier import does not persist.
                    ambientSettings.Angle.Unit.Value = Autodesk.Civil.AngleUnitType.DecimalDegree;
                    ambientSettings.Angle.Format.Value = Autodesk.Civil.AngleFormatType.DecimalDegrees;
                }
                else if (string.Compare(unitStr, "decimal dd.mm.ss", ignoreCase: true) == 0)
                {
                    // "decimal dd.mm.ss" uses the same unit as "decimal degrees" and differs only
                    // in showing degrees, minutes and seconds.
                    ambientSettings.Angle.Unit.Value = Autodesk.Civil.AngleUnitType.DecimalDegree;
                    ambientSettings.Angle.Format.Value = Autodesk.Civil.AngleFormatType.DegreesMinutesSeconds;
                }


            }

            // Mirrors the angle block, but writes the separate direction setting used for bearings
            // and azimuths. The matching branches return, but this is the last step, so that only
            // ends the method.
            if (directionUnit != null)
            {
                string unitStr = getValue(directionUnit);

                if (string.Compare(unitStr, "radians", ignoreCase: true) == 0)
                {
                    drawingSettings.AmbientSettings.Direction.Unit.Value = Autodesk.Civil.AngleUnitType.Radian;
                    return;
                }
                else if (string.Compare(unitStr, "grads", ignoreCase: true) == 0)
                {
                    drawingSettings.AmbientSettings.Direction.Unit.Value = AngleUnitType.Gradian;
                    return;
                }
                else if (string.Compare(unitStr, "decimal degrees", ignoreCase: true) == 0)
                {
                    drawingSettings.AmbientSettings.Direction.Unit.Value = Autodesk.Civil.AngleUnitType.DecimalDegree;
                    drawingSettings.AmbientSettings.Direction.Format.Value = Autodesk.Civil.AngleFormatType.DecimalDegrees;
                    return;
                }
                else if (string.Compare(unitStr, "decimal dd.mm.ss", ignoreCase: true) == 0)
                {
                    // No return follows here, but control reaches the end of the method anyway, so
                    // the outcome matches the other branches.
                    drawingSettings.AmbientSettings.Direction.Unit.Value = Autodesk.Civil.AngleUnitType.DecimalDegree;
                    drawingSettings.AmbientSettings.Direction.Format.Value = Autodesk.Civil.AngleFormatType.DegreesMinutesSeconds;
                }
            }

        }






    }
}
