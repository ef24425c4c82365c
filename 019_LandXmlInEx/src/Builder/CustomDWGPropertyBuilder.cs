/*
 * Writes custom properties into the active document's drawing summary info. It copies the current
 * SummaryInfo, sets the key to the value, adding or replacing it, and assigns the result back. The
 * object overload skips null values and passes getValue(value) to the string overload.
 */
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Gis.Map.ObjectData;

namespace LandXmlInEx.Builder
{
    public class CustomDWGPropertyBuilder:Builder<CustomDWGPropertyBuilder>
    {
        public void SetCustomProperty(string key,string value)
        {
            Database db = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
            DatabaseSummaryInfo newInf = new DatabaseSummaryInfoBuilder(db.SummaryInfo) {
                CustomPropertyTable = {
                    [key] = value
                }
            }.ToDatabaseSummaryInfo();
            
            db.SummaryInfo = newInf;
        }

        public void SetCustomProperty(string key, object value)
        {
            if (value != null)
            {
                SetCustomProperty(key, getValue(value));
            }
        }
    }
}
