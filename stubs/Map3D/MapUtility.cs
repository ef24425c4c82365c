// Stand-in for Map 3D's Autodesk.Gis.Map.Utilities: the utility object of a project and the value type of
// object data fields.
using System.Globalization;

namespace Autodesk.Gis.Map.Utilities
{
    public class MapUtility
    {
        public ObjectData.FieldDefinitions NewODFieldDefinitions() => new ObjectData.FieldDefinitions();
    }

    public class MapValue
    {
        public MapValue() { }
        public MapValue(string value) { StrValue = value ?? ""; }
        public string StrValue { get; private set; } = "";
        public MapValue Assign(string value) { StrValue = value ?? ""; return this; }
        public MapValue Assign(double value) { StrValue = value.ToString("R", CultureInfo.InvariantCulture); return this; }
        public double DoubleValue => double.Parse(StrValue, CultureInfo.InvariantCulture);
        public override string ToString() => StrValue;
    }
}
