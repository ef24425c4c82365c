// Stand-in for the ActiveX AcadSummaryInfo (AcadDocument.SummaryInfo): the drawing's custom properties,
// read and written over the same store as the managed Database.SummaryInfo.
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.Interop
{
    public interface AcadSummaryInfo
    {
        int NumCustomInfo();
        void AddCustomInfo(string key, string value);
        void RemoveCustomByIndex(int index);
    }

    class SummaryInfoStandIn : AcadSummaryInfo
    {
        readonly Database db;
        public SummaryInfoStandIn(Database db) { this.db = db; }
        List<KeyValuePair<string, string>> Custom => db.SummaryInfo.Custom;
        public int NumCustomInfo() => Custom.Count;
        public void AddCustomInfo(string key, string value)
        {
            if (Custom.Exists(kv => kv.Key == key)) throw new System.ArgumentException("custom property exists: " + key);
            Custom.Add(new KeyValuePair<string, string>(key, value ?? ""));
        }
        public void RemoveCustomByIndex(int index) => Custom.RemoveAt(index);
    }
}
