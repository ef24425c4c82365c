// Stand-in for the FDO API (OSGeo.FDO.*, FDO 3.x as shipped with Map 3D 2023) and its SDF provider
// ("OSGeo.SDF.4.2"). The "SDF file" is a plain JSON file of the stand-in's own: schemas, classes with
// their property definitions, and the rows. Auto-generated ids take the highest id in the class plus one.
// Geometry values are FGF bytes (kept base64 in the file).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using OSGeo.FDO.Commands;
using OSGeo.FDO.Connections;
using OSGeo.FDO.Expression;
using OSGeo.FDO.Schema;

namespace OSGeo.FDO.ClientServices
{
    public static class FeatureAccessManager
    {
        public static ConnectionManager GetConnectionManager() => new ConnectionManager();
    }

    public class ConnectionManager
    {
        public IConnection CreateConnection(string providerName)
        {
            // Only provider names starting with "OSGeo.SDF" are accepted, and each gets an SDF
            // connection; any other name throws here, whereas FDO's connection manager creates a
            // connection for any provider listed in its registry.
            if (!providerName.StartsWith("OSGeo.SDF", StringComparison.OrdinalIgnoreCase))
                throw new Common.Exception("Provider '" + providerName + "' is not registered.");
            return new Sdf.SdfConnection();
        }
    }
}

namespace OSGeo.FDO.Common
{
    public class Exception : System.Exception
    {
        public Exception(string message) : base(message) { }
    }
}

namespace OSGeo.FDO.Connections.Capabilities
{
    /// <summary>Marks the namespace (the files import it; they call nothing in it).</summary>
    internal static class NamespaceDoc { }
}

namespace OSGeo.FDO.Connections
{
    public enum ConnectionState { ConnectionState_Busy, ConnectionState_Closed, ConnectionState_Open, ConnectionState_Pending }

    public interface IConnection : IDisposable
    {
        IConnectionInfo ConnectionInfo { get; }
        ConnectionState ConnectionState { get; }
        ConnectionState Open();
        void Close();
        ICommand CreateCommand(CommandType type);
    }

    public interface IConnectionInfo
    {
        IConnectionPropertyDictionary ConnectionProperties { get; }
    }

    public interface IConnectionPropertyDictionary
    {
        void SetProperty(string name, string value);
        string GetProperty(string name);
    }

    public class PropertyDictionary : IConnectionPropertyDictionary, IConnectionInfo
    {
        readonly Dictionary<string, string> values = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        public void SetProperty(string name, string value) => values[name] = value;
        public string GetProperty(string name) => values.TryGetValue(name, out var v) ? v : null;
        public IConnectionPropertyDictionary ConnectionProperties => this;
    }
}

namespace OSGeo.FDO.Commands
{
    public enum CommandType
    {
        CommandType_Select, CommandType_Insert, CommandType_Delete, CommandType_Update, CommandType_DescribeSchema,
        CommandType_ApplySchema, CommandType_CreateDataStore, CommandType_DestroyDataStore,
    }

    public interface ICommand { }

    public class PropertyValue
    {
        public PropertyValue(string name, ValueExpression value) { Name = name; Value = value; }
        public string Name { get; set; }
        public ValueExpression Value { get; set; }
    }

    public class PropertyValueCollection : List<PropertyValue> { }
}

namespace OSGeo.FDO.Commands.DataStore
{
    public interface ICreateDataStore : ICommand
    {
        Connections.IConnectionPropertyDictionary DataStoreProperties { get; }
        void Execute();
    }
}

namespace OSGeo.FDO.Commands.Schema
{
    public interface IApplySchema : ICommand
    {
        FeatureSchema FeatureSchema { get; set; }
        void Execute();
    }
}

namespace OSGeo.FDO.Commands.Feature
{
    public interface IFeatureCommand : ICommand
    {
        void SetFeatureClassName(string name);
        void SetFilter(string filter);
    }
    public interface ISelect : IFeatureCommand { IFeatureReader Execute(); }
    public interface IDelete : IFeatureCommand { int Execute(); }
    public interface IInsert : ICommand
    {
        void SetFeatureClassName(string name);
        PropertyValueCollection PropertyValues { get; }
        IFeatureReader Execute();
    }

    public interface IFeatureReader : IDisposable
    {
        bool ReadNext();
        string GetString(string name);
        int GetInt32(string name);
        double GetDouble(string name);
        byte[] GetGeometry(string name);
        bool IsNull(string name);
        void Close();
    }
}

namespace OSGeo.FDO.Expression
{
    public abstract class ValueExpression
    {
        internal abstract object Raw { get; }
    }
    public class StringValue : ValueExpression
    {
        public StringValue(string value) { String = value; }
        public string String { get; set; }
        internal override object Raw => String;
    }
    public class Int32Value : ValueExpression
    {
        public Int32Value(int value) { Int32 = value; }
        public int Int32 { get; set; }
        internal override object Raw => Int32;
    }
    public class DoubleValue : ValueExpression
    {
        public DoubleValue(double value) { Double = value; }
        public double Double { get; set; }
        internal override object Raw => Double;
    }
    public class GeometryValue : ValueExpression
    {
        public GeometryValue(byte[] fgf) { Geometry = fgf; }
        public byte[] Geometry { get; set; }
        internal override object Raw => Geometry;
    }
}

namespace OSGeo.FDO.Schema
{
    public enum DataType { DataType_Boolean, DataType_Byte, DataType_DateTime, DataType_Decimal, DataType_Double, DataType_Int16, DataType_Int32, DataType_Int64, DataType_Single, DataType_String, DataType_BLOB, DataType_CLOB }
    public enum GeometricType { GeometricType_Point = 1, GeometricType_Curve = 2, GeometricType_Surface = 4, GeometricType_Solid = 8 }

    public abstract class PropertyDefinition
    {
        protected PropertyDefinition(string name, string description) { Name = name; Description = description; }
        public string Name { get; set; }
        public string Description { get; set; }
    }
    public class DataPropertyDefinition : PropertyDefinition
    {
        public DataPropertyDefinition(string name, string description) : base(name, description) { }
        public DataType DataType { get; set; } = DataType.DataType_String;
        public bool IsAutoGenerated { get; set; }
    }
    public class GeometricPropertyDefinition : PropertyDefinition
    {
        public GeometricPropertyDefinition(string name, string description) : base(name, description) { }
        /// <summary>GeometricType flags, ORed.</summary>
        public int GeometryTypes { get; set; } = 7;
    }
    public class PropertyDefinitionCollection : List<PropertyDefinition> { }
    public class DataPropertyDefinitionCollection : List<DataPropertyDefinition> { }

    public class FeatureClass
    {
        public FeatureClass(string name, string description) { Name = name; Description = description; }
        public string Name { get; set; }
        public string Description { get; set; }
        public PropertyDefinitionCollection Properties { get; } = new PropertyDefinitionCollection();
        public DataPropertyDefinitionCollection IdentityProperties { get; } = new DataPropertyDefinitionCollection();
        public GeometricPropertyDefinition GeometryProperty { get; set; }
    }
    public class FeatureClassCollection : List<FeatureClass> { }

    public class FeatureSchema
    {
        public FeatureSchema(string name, string description) { Name = name; Description = description; }
        public string Name { get; set; }
        public string Description { get; set; }
        public FeatureClassCollection Classes { get; } = new FeatureClassCollection();
    }
}

namespace OSGeo.FDO.Geometry
{
    public interface IGeometry { }
    public interface IDirectPosition { double X { get; } double Y { get; } }
    public interface IPoint : IGeometry { IDirectPosition Position { get; } }

    /// <summary>FGF (FDO geometry format): int32 type (1 = point), int32 dimensionality (0 = XY), then the ordinates.</summary>
    public class FgfGeometryFactory
    {
        class Pos : IDirectPosition { public double X { get; set; } public double Y { get; set; } }
        class Pt : IPoint { public IDirectPosition Position { get; set; } }
        public IDirectPosition CreatePositionXY(double x, double y) => new Pos { X = x, Y = y };
        public IPoint CreatePoint(IDirectPosition position) => new Pt { Position = position };
        /// <summary>
        /// Writes only a 2D point: any other geometry fails the cast with an InvalidCastException,
        /// whereas FDO's FgfGeometryFactory also encodes lines, polygons and the other geometry
        /// types.
        /// </summary>
        public byte[] GetFgf(IGeometry geometry)
        {
            var p = ((IPoint)geometry).Position;
            var ms = new MemoryStream();
            using (var w = new BinaryWriter(ms)) { w.Write(1); w.Write(0); w.Write(p.X); w.Write(p.Y); }
            return ms.ToArray();
        }
        public IGeometry CreateGeometryFromFgf(byte[] fgf)
        {
            using (var r = new BinaryReader(new MemoryStream(fgf)))
            {
                // Only point FGF is read here; FDO's factory also reads curves, surfaces and
                // multi-geometries.
                if (r.ReadInt32() != 1) throw new Common.Exception("Only FGF points are supported.");
                // The dimensionality is read but not used, so exactly two ordinates follow; FDO's
                // factory reads Z and M ordinates as the dimensionality flags say.
                int dim = r.ReadInt32();
                double x = r.ReadDouble(), y = r.ReadDouble();
                return CreatePoint(CreatePositionXY(x, y));
            }
        }
    }
}

namespace OSGeo.FDO.Sdf
{
    using OSGeo.FDO.Commands.DataStore;
    using OSGeo.FDO.Commands.Feature;
    using OSGeo.FDO.Commands.Schema;

    /// <summary>The stand-in's SDF file: schemas, classes and rows, saved as JSON.</summary>
    public class SdfStore
    {
        public class Prop { public string Name; public string Kind; public string DataType; public bool AutoGenerated; public int GeometryTypes; }
        public class Cls
        {
            public string Schema, Name, Geometry;
            public List<string> Identity = new List<string>();
            public List<Prop> Properties = new List<Prop>();
            public List<Dictionary<string, object>> Rows = new List<Dictionary<string, object>>();
        }
        public List<Cls> Classes = new List<Cls>();

        public static SdfStore Load(string file)
        {
            var s = JsonConvert.DeserializeObject<SdfStore>(File.ReadAllText(file)) ?? new SdfStore();
            foreach (var c in s.Classes)
                foreach (var row in c.Rows)
                    foreach (var p in c.Properties)
                        if (row.TryGetValue(p.Name, out var v) && v != null) row[p.Name] = Typed(p, v);
            return s;
        }
        static object Typed(Prop p, object v)
        {
            if (p.Kind == "geometry") return v is byte[] ? v : Convert.FromBase64String((string)v);
            switch (p.DataType)
            {
                case "DataType_Int32": case "DataType_Int16": return Convert.ToInt32(v, CultureInfo.InvariantCulture);
                case "DataType_Int64": return Convert.ToInt64(v, CultureInfo.InvariantCulture);
                case "DataType_Double": case "DataType_Single": case "DataType_Decimal": return Convert.ToDouble(v, CultureInfo.InvariantCulture);
                case "DataType_Boolean": return Convert.ToBoolean(v, CultureInfo.InvariantCulture);
                default: return Convert.ToString(v, CultureInfo.InvariantCulture);
            }
        }
        public void Save(string file) => File.WriteAllText(file, JsonConvert.SerializeObject(this, Formatting.Indented));

        /// <summary>"Schema:Class" or "Class".</summary>
        public Cls Find(string name)
        {
            var i = name.IndexOf(':');
            string schema = i < 0 ? null : name.Substring(0, i), cls = i < 0 ? name : name.Substring(i + 1);
            return Classes.FirstOrDefault(c => c.Name == cls && (schema == null || c.Schema == schema))
                ?? throw new Common.Exception("Feature class '" + name + "' is not in the schema.");
        }

        /// <summary>Rows that pass an FDO filter of the forms "prop = value", joined by OR/AND ("" or null: all).</summary>
        public static IEnumerable<Dictionary<string, object>> Filter(Cls c, string filter)
        {
            if (string.IsNullOrWhiteSpace(filter)) return c.Rows.ToList();
            // Filters here know only "=", "<>" and "!=" terms, joined by OR and AND, with AND
            // binding tighter; FDO's filter language also has ordering comparisons, LIKE, IN,
            // functions, spatial conditions and nested parentheses.
            var ors = System.Text.RegularExpressions.Regex.Split(filter.Trim(), @"\s+OR\s*$|\s+OR\s+", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                .Where(s => s.Trim().Length > 0).ToList();
            return c.Rows.Where(r => ors.Any(o => System.Text.RegularExpressions.Regex.Split(o, @"\s+AND\s+", System.Text.RegularExpressions.RegexOptions.IgnoreCase).All(t => Term(r, t)))).ToList();
        }
        static bool Term(Dictionary<string, object> row, string term)
        {
            // Parentheses are only trimmed from the ends of a term. A term that is not an equality
            // or inequality, such as "A > 3", throws "Filter not understood" here, while FDO
            // evaluates it.
            var m = System.Text.RegularExpressions.Regex.Match(term.Trim().Trim('(', ')').Trim(), @"^""?([^""=<>!\s]+)""?\s*(=|<>|!=)\s*(.+)$");
            if (!m.Success) throw new Common.Exception("Filter not understood: " + term);
            string name = m.Groups[1].Value, val = m.Groups[3].Value.Trim();
            if (val.StartsWith("'") && val.EndsWith("'")) val = val.Substring(1, val.Length - 2).Replace("''", "'");
            row.TryGetValue(name, out var v);
            bool eq = v is double || v is int || v is long
                ? double.TryParse(val, NumberStyles.Float, CultureInfo.InvariantCulture, out var d) && Convert.ToDouble(v, CultureInfo.InvariantCulture) == d
                : string.Equals(Convert.ToString(v, CultureInfo.InvariantCulture), val);
            return m.Groups[2].Value == "=" ? eq : !eq;
        }
    }

    public class SdfConnection : IConnection
    {
        readonly Connections.PropertyDictionary info = new Connections.PropertyDictionary();
        internal SdfStore Store;
        public IConnectionInfo ConnectionInfo => info;
        public ConnectionState ConnectionState { get; private set; } = ConnectionState.ConnectionState_Closed;
        internal string File => info.GetProperty("File");
        public ConnectionState Open()
        {
            if (!System.IO.File.Exists(File)) throw new Common.Exception("SDF file '" + File + "' does not exist.");
            Store = SdfStore.Load(File);
            return ConnectionState = ConnectionState.ConnectionState_Open;
        }
        public void Close() { Store = null; ConnectionState = ConnectionState.ConnectionState_Closed; }
        public void Dispose() => Close();
        internal void Save() => Store.Save(File);
        internal SdfStore OpenStore() => Store ?? throw new Common.Exception("The connection is not open.");

        public ICommand CreateCommand(CommandType type)
        {
            switch (type)
            {
                case CommandType.CommandType_CreateDataStore: return new CreateDataStore();
                case CommandType.CommandType_ApplySchema: return new ApplySchema(this);
                case CommandType.CommandType_Select: return new Select(this);
                case CommandType.CommandType_Insert: return new Insert(this);
                case CommandType.CommandType_Delete: return new Delete(this);
            }
            // Update, DescribeSchema and DestroyDataStore are in CommandType but throw here,
            // though FDO's SDF provider supports Update and DescribeSchema.
            throw new Common.Exception("Command " + type + " is not supported by the SDF provider.");
        }

        class CreateDataStore : ICreateDataStore
        {
            readonly Connections.PropertyDictionary props = new Connections.PropertyDictionary();
            public IConnectionPropertyDictionary DataStoreProperties => props;
            public void Execute()
            {
                var file = props.GetProperty("File");
                if (System.IO.File.Exists(file)) throw new Common.Exception("SDF file '" + file + "' already exists.");
                new SdfStore().Save(file);
            }
        }

        class ApplySchema : IApplySchema
        {
            readonly SdfConnection c;
            public ApplySchema(SdfConnection c) { this.c = c; }
            public FeatureSchema FeatureSchema { get; set; }
            public void Execute()
            {
                var s = c.OpenStore();
                foreach (var fc in FeatureSchema.Classes)
                {
                    s.Classes.RemoveAll(x => x.Schema == FeatureSchema.Name && x.Name == fc.Name);
                    var cls = new SdfStore.Cls { Schema = FeatureSchema.Name, Name = fc.Name, Geometry = fc.GeometryProperty?.Name };
                    cls.Identity.AddRange(fc.IdentityProperties.Select(p => p.Name));
                    foreach (var p in fc.Properties)
                        cls.Properties.Add(p is GeometricPropertyDefinition g
                            ? new SdfStore.Prop { Name = g.Name, Kind = "geometry", GeometryTypes = g.GeometryTypes }
                            : new SdfStore.Prop { Name = p.Name, Kind = "data", DataType = ((DataPropertyDefinition)p).DataType.ToString(), AutoGenerated = ((DataPropertyDefinition)p).IsAutoGenerated });
                    s.Classes.Add(cls);
                }
                c.Save();
            }
        }

        class Select : ISelect
        {
            readonly SdfConnection c; string cls, filter;
            public Select(SdfConnection c) { this.c = c; }
            public void SetFeatureClassName(string name) => cls = name;
            public void SetFilter(string f) => filter = f;
            public IFeatureReader Execute()
            {
                var k = c.OpenStore().Find(cls);
                return new FeatureReader(k, SdfStore.Filter(k, filter));
            }
        }

        class Delete : IDelete
        {
            readonly SdfConnection c; string cls, filter;
            public Delete(SdfConnection c) { this.c = c; }
            public void SetFeatureClassName(string name) => cls = name;
            public void SetFilter(string f) => filter = f;
            public int Execute()
            {
                var k = c.OpenStore().Find(cls);
                var gone = SdfStore.Filter(k, filter).ToList();
                k.Rows.RemoveAll(r => gone.Contains(r));
                c.Save();
                return gone.Count;
            }
        }

        class Insert : IInsert
        {
            readonly SdfConnection c; string cls;
            public Insert(SdfConnection c) { this.c = c; }
            public void SetFeatureClassName(string name) => cls = name;
            public PropertyValueCollection PropertyValues { get; } = new PropertyValueCollection();
            public IFeatureReader Execute()
            {
                var k = c.OpenStore().Find(cls);
                var row = new Dictionary<string, object>();
                foreach (var pv in PropertyValues)
                {
                    var p = k.Properties.FirstOrDefault(x => x.Name == pv.Name) ?? throw new Common.Exception("Property '" + pv.Name + "' is not in class '" + k.Name + "'.");
                    if (p.AutoGenerated) throw new Common.Exception("Property '" + pv.Name + "' is generated and read-only.");
                    row[p.Name] = pv.Value == null ? null : p.Kind == "geometry" ? pv.Value.Raw : ConvertTo(p, pv.Value.Raw);
                }
                foreach (var p in k.Properties.Where(x => x.AutoGenerated))
                    row[p.Name] = k.Rows.Select(r => r.TryGetValue(p.Name, out var v) && v != null ? Convert.ToInt32(v) : 0).DefaultIfEmpty(0).Max() + 1;
                k.Rows.Add(row);
                c.Save();
                // The returned reader holds the whole inserted row, so any property can be read
                // from it; FDO's insert returns a reader of the new feature's identity properties.
                return new FeatureReader(k, new[] { row });
            }
            static object ConvertTo(SdfStore.Prop p, object v)
            {
                switch (p.DataType)
                {
                    case "DataType_Int32": case "DataType_Int16": return Convert.ToInt32(v, CultureInfo.InvariantCulture);
                    case "DataType_Double": case "DataType_Single": case "DataType_Decimal": return Convert.ToDouble(v, CultureInfo.InvariantCulture);
                    case "DataType_String": return Convert.ToString(v, CultureInfo.InvariantCulture);
                    default: return v;
                }
            }
        }
    }

    /// <summary>Reads rows of one class; a null value throws as FDO does.</summary>
    public class FeatureReader : IFeatureReader
    {
        readonly SdfStore.Cls cls; readonly List<Dictionary<string, object>> rows; int i = -1;
        public FeatureReader(SdfStore.Cls cls, IEnumerable<Dictionary<string, object>> rows) { this.cls = cls; this.rows = rows.ToList(); }
        public SdfStore.Cls Class => cls;
        public bool ReadNext() => ++i < rows.Count;
        object Value(string name)
        {
            if (i < 0 || i >= rows.Count) throw new Common.Exception("The reader is not on a row.");
            if (!cls.Properties.Any(p => p.Name == name)) throw new Common.Exception("Property '" + name + "' is not in class '" + cls.Name + "'.");
            rows[i].TryGetValue(name, out var v);
            return v ?? throw new Common.Exception("Property '" + name + "' value is NULL.");
        }
        public bool IsNull(string name) => !rows[i].TryGetValue(name, out var v) || v == null;
        public string GetString(string name) => Convert.ToString(Value(name), CultureInfo.InvariantCulture);
        public int GetInt32(string name) => Convert.ToInt32(Value(name), CultureInfo.InvariantCulture);
        public double GetDouble(string name) => Convert.ToDouble(Value(name), CultureInfo.InvariantCulture);
        public byte[] GetGeometry(string name) => (byte[])Value(name);
        public int GetPropertyCount() => cls.Properties.Count;
        public string GetPropertyName(int index) => cls.Properties[index].Name;
        /// <summary>
        /// Close and Dispose do nothing in this stub, so the reader still works after them; an FDO
        /// reader can't be used once it is closed.
        /// </summary>
        public void Close() { }
        public void Dispose() { }
    }
}
