/*
 * Sets the active Civil 3D drawing's coordinate system code from a horizontal datum and a
 * coordinate system name. The two values are joined as datum, underscore, name, and looked up in a
 * fixed table of 57 entries. Only an exact, case-sensitive match changes the setting.
 */
using System.Collections.Generic;
using Autodesk.Gis.Map;
using Autodesk.Gis.Map.ObjectData;
using Autodesk.Gis.Map.Project;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.Civil.ApplicationServices;

namespace LandXmlInEx.Builder
{
    public class CoordinateSystemBuilder:Builder<CoordinateSystemBuilder>
    {
        public void Build(DBProvider provider,object horizontalDatum, object horizontalCoordinateSystemName)
        {
            // Keys are a datum prefix, an underscore, a zone number from 1 to 19 and "(X,Y)";
            // values are the codes to assign. Dictionary.Add throws on a repeated key, so every
            // key must stay unique. The table is rebuilt on each call.
            Dictionary<string, string> dict = new Dictionary<string, string>();
            dict.Add("JGD2000_1(X,Y)", "JGD2K-01-7P");
            dict.Add("JGD2000_2(X,Y)", "JGD2K-02-7P");
            dict.Add("JGD2000_3(X,Y)", "JGD2K-03-7P");
            dict.Add("JGD2000_4(X,Y)", "JGD2K-04-7P");
            dict.Add("JGD2000_5(X,Y)", "JGD2K-05-7P");
            dict.Add("JGD2000_6(X,Y)", "JGD2K-06-7P");
            dict.Add("JGD2000_7(X,Y)", "JGD2K-07-7P");
            dict.Add("JGD2000_8(X,Y)", "JGD2K-08-7P");
            dict.Add("JGD2000_9(X,Y)", "JGD2K-09-7P");
            dict.Add("JGD2000_10(X,Y)", "JGD2K-10-7P");
            dict.Add("JGD2000_11(X,Y)", "JGD2K-11-7P");
            dict.Add("JGD2000_12(X,Y)", "JGD2K-12-7P");
            dict.Add("JGD2000_13(X,Y)", "JGD2K-13-7P");
            dict.Add("JGD2000_14(X,Y)", "JGD2K-14-7P");
            dict.Add("JGD2000_15(X,Y)", "JGD2K-15-7P");
            dict.Add("JGD2000_16(X,Y)", "JGD2K-16-7P");
            dict.Add("JGD2000_17(X,Y)", "JGD2K-17-7P");
            dict.Add("JGD2000_18(X,Y)", "JGD2K-18-7P-C");
            dict.Add("JGD2000_19(X,Y)", "JGD2K-19-7P");
            dict.Add("JGD2011_1(X,Y)", "JGD2011-01");
            dict.Add("JGD2011_2(X,Y)", "JGD2011-02");
            dict.Add("JGD2011_3(X,Y)", "JGD2011-03");
            dict.Add("JGD2011_4(X,Y)", "JGD2011-04");
            dict.Add("JGD2011_5(X,Y)", "JGD2011-05");
            dict.Add("JGD2011_6(X,Y)", "JGD2011-06-ITRF94");
            dict.Add("JGD2011_7(X,Y)", "JGD2011-07-ITRF08");
            dict.Add("JGD2011_8(X,Y)", "JGD2011-08-ITRF08");
            dict.Add("JGD2011_9(X,Y)", "JGD2011-09");
            dict.Add("JGD2011_10(X,Y)", "JGD2011-10");
            dict.Add("JGD2011_11(X,Y)", "JGD2011-11");
            dict.Add("JGD2011_12(X,Y)", "JGD2011-12");
            dict.Add("JGD2011_13(X,Y)", "JGD2011-13");
            dict.Add("JGD2011_14(X,Y)", "JGD2011-14");
            dict.Add("JGD2011_15(X,Y)", "JGD2011-15");
            dict.Add("JGD2011_16(X,Y)", "JGD2011-16");
            dict.Add("JGD2011_17(X,Y)", "JGD2011-17");
            dict.Add("JGD2011_18(X,Y)", "JGD2011-18");
            dict.Add("JGD2011_19(X,Y)", "JGD2011-19");
            dict.Add("TD_1(X,Y)", "JPNGSI01-7");
            dict.Add("TD_2(X,Y)", "JPNGSI02-7");
            dict.Add("TD_3(X,Y)", "JPNGSI03-7");
            dict.Add("TD_4(X,Y)", "JPNGSI04-7");
            dict.Add("TD_5(X,Y)", "JPNGSI05-7");
            dict.Add("TD_6(X,Y)", "JPNGSI06-7");
            dict.Add("TD_7(X,Y)", "JPNGSI07-7");
            dict.Add("TD_8(X,Y)", "JPNGSI08-7");
            dict.Add("TD_9(X,Y)", "JPNGSI09-7");
            dict.Add("TD_10(X,Y)", "JPNGSI10-7");
            dict.Add("TD_11(X,Y)", "JPNGSI11-7");
            dict.Add("TD_12(X,Y)", "JPNGSI12-7");
            dict.Add("TD_13(X,Y)", "JPNGSI13-7");
            dict.Add("TD_14(X,Y)", "JPNGSI14-7");
            dict.Add("TD_15(X,Y)", "JPNGSI15-7");
            dict.Add("TD_16(X,Y)", "JPNGSI16-7");
            dict.Add("TD_17(X,Y)", "JPNGSI17-7");
            dict.Add("TD_18(X,Y)", "JPNGSI18-7-C");
            dict.Add("TD_19(X,Y)", "JPNGSI19-7");

            // The null check runs after the table is built, so a missing datum or name simply
            // returns without changing the drawing.
            if (horizontalDatum == null || horizontalCoordinateSystemName == null)
            {
                return;
            }
            // Example: if getValue yields "JGD2011" and "9(X,Y)", the key is "JGD2011_9(X,Y)",
            // which selects "JGD2011-09".
            string key = getValue(horizontalDatum) + "_" + getValue(horizontalCoordinateSystemName);
            // A key that is not in the table leaves the drawing's current code unchanged, and no
            // message is written.
            if(dict.ContainsKey(key))
            {
                // Any exception raised while assigning the code is caught and discarded, so a
                // rejected code leaves the earlier setting in place.
                try
                {
                    var civilDctionary = CivilApplication.ActiveDocument;
                    civilDctionary.Settings.DrawingSettings.UnitZoneSettings.CoordinateSystemCode =dict[key];
                }
                catch
                {

                }
            }
        }
    }
}
