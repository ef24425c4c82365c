// Stand-in for Civil 3D's COGO points (Autodesk.Civil.DatabaseServices.CogoPoint, CogoPointCollection),
// point groups (PointGroup, PointGroupCollection, StandardPointGroupQuery) and user-defined properties
// (UDPClassification, UDP, UDPDouble, UDPString, AttributeTypeInfo*). A COGO point is an entity of model
// space with its number, name, description, location and UDP values; a point group keeps its query and
// gives the numbers of the points it includes; classifications and their UDP definitions are objects of
// the drawing.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.Civil.DatabaseServices;
using Newtonsoft.Json;

namespace Autodesk.Civil.DatabaseServices
{
    public class CogoPoint : Entity
    {
        [JsonProperty] public uint PointNumber { get; set; }
        [JsonProperty] public string PointName { get; set; } = "";
        [JsonProperty] public string RawDescription { get; set; } = "";
        [JsonProperty] public Point3d Location { get; set; }
        /// <summary>UDP values by UDP name, as text.</summary>
        [JsonProperty] public SortedDictionary<string, string> UdpValues { get; set; } = new SortedDictionary<string, string>();
        public double Easting { get => Location.X; set => Location = new Point3d(value, Location.Y, Location.Z); }
        public double Northing { get => Location.Y; set => Location = new Point3d(Location.X, value, Location.Z); }
        /// <summary>NaN when the point has no elevation.</summary>
        public double Elevation { get => Location.Z; set => Location = new Point3d(Location.X, Location.Y, value); }
        public override string DisplayName => "Point";

        public double GetUDPValue(UDPDouble udp) => UdpValues.TryGetValue(udp.Name, out var s) ? double.Parse(s, CultureInfo.InvariantCulture) : udp.DefaultValue;
        public string GetUDPValue(UDPString udp) => UdpValues.TryGetValue(udp.Name, out var s) ? s : udp.DefaultValue;
        public void SetUDPValue(UDPDouble udp, double value)
        {
            if (value > udp.UpperBoundValue || value < udp.LowerBoundValue) throw new ArgumentException("value out of the UDP's bounds: " + udp.Name);
            UdpValues[udp.Name] = value.ToString("R", CultureInfo.InvariantCulture);
        }
        public void SetUDPValue(UDPString udp, string value) => UdpValues[udp.Name] = value ?? "";

        protected override IEnumerable<Point3d> ExtentPoints() { yield return new Point3d(Location.X, Location.Y, double.IsNaN(Location.Z) ? 0 : Location.Z); }
        protected override void DrawGeometry(WorldDraw wd)
        {
            var p = ExtentPoints().First();
            wd.Geometry.Circle(p, 0.5, Vector3d.ZAxis);
            wd.Geometry.Text(p + new Vector3d(0.7, 0.7, 0), Vector3d.ZAxis, Vector3d.XAxis, 1.0, 1.0, 0, PointNumber + " " + PointName);
        }
        public override string Describe() =>
            "#" + PointNumber + " \"" + PointName + "\" desc=\"" + RawDescription + "\" at " + F(Location.X) + "," + F(Location.Y) + "," + (double.IsNaN(Location.Z) ? "-" : F(Location.Z))
            + (UdpValues.Count > 0 ? " " + string.Join(" ", UdpValues.Select(kv => kv.Key + "=" + kv.Value)) : "") + " layer=" + Layer;
    }

    /// <summary>The drawing's COGO points: every CogoPoint of the database.</summary>
    public class CogoPointCollection : IEnumerable
    {
        readonly Database db;
        public CogoPointCollection(Database db) { this.db = db; }
        IEnumerable<CogoPoint> Live => db.AllObjects.OfType<CogoPoint>().Where(p => !p.IsErased);
        public int Count => Live.Count();
        public IEnumerator GetEnumerator() => Live.Select(p => p.ObjectId).ToList().GetEnumerator();

        /// <summary>A new point in model space with the next free number and the default point style.</summary>
        public ObjectId Add(Point3d location, bool useNextPointNumber)
        {
            // This stub ignores useNextPointNumber and always numbers the new point one above the
            // highest number among points not erased, or 1 when there are none; Civil 3D acts on
            // the flag.
            uint next = Live.Select(p => p.PointNumber).DefaultIfEmpty(0u).Max() + 1;
            var p = new CogoPoint { Location = location, PointNumber = next };
            var style = new Autodesk.Civil.Settings.SettingsPoint(db).Styles.Point.Value;
            var styles = new Styles.PointStyleCollection(db);
            if (!string.IsNullOrEmpty(style) && styles.Contains(style)) p.StyleId = styles[style];
            var ms = (BlockTableRecord)SymbolUtilityModelSpace().GetObject(OpenMode.ForWrite);
            return ms.AppendEntity(p);
        }
        public ObjectIdCollection Add(Point3dCollection locations, bool useNextPointNumber)
        {
            var ids = new ObjectIdCollection();
            foreach (Point3d p in locations) ids.Add(Add(p, useNextPointNumber));
            return ids;
        }
        public void Remove(uint pointNumber) { foreach (var p in Live.Where(p => p.PointNumber == pointNumber).ToList()) p.Erase(); }
        public void Remove(ObjectId id) { if (id.GetObject(OpenMode.ForRead) is CogoPoint p) p.Erase(); }
        ObjectId SymbolUtilityModelSpace() => ((BlockTable)db.BlockTableId.GetObject(OpenMode.ForRead))[BlockTableRecord.ModelSpace];

        public void SetPointName(ObjectId id, string name) => ((CogoPoint)id.GetObject(OpenMode.ForWrite)).PointName = name;
        public void SetPointName(IEnumerable<ObjectId> ids, IEnumerable<string> names)
        {
            var n = names.ToList(); var i = ids.ToList();
            if (n.Count != i.Count) throw new ArgumentException("ids and names differ in count");
            for (int k = 0; k < i.Count; k++) SetPointName(i[k], n[k]);
        }
        public void SetElevation(IEnumerable<ObjectId> ids, IEnumerable<double> elevations)
        {
            var e = elevations.ToList(); var i = ids.ToList();
            if (e.Count != i.Count) throw new ArgumentException("ids and elevations differ in count");
            for (int k = 0; k < i.Count; k++) ((CogoPoint)i[k].GetObject(OpenMode.ForWrite)).Elevation = e[k];
        }
    }

    /// <summary>The query of a point group: point numbers as "1,4,7-9".</summary>
    public class StandardPointGroupQuery
    {
        /// <summary>
        /// This stub's query has only the included point numbers, as single numbers and ranges such
        /// as "7-9". Civil 3D's StandardPointGroupQuery also offers exclusion lists and criteria on
        /// names, raw descriptions and elevations, none of which a group here can filter by.
        /// </summary>
        public string IncludeNumbers { get; set; } = "";
        internal bool Includes(uint n)
        {
            foreach (var part in (IncludeNumbers ?? "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
            {
                var r = part.Trim().Split('-');
                if (r.Length == 2 ? n >= uint.Parse(r[0]) && n <= uint.Parse(r[1]) : n == uint.Parse(r[0])) return true;
            }
            return false;
        }
    }

    public class PointGroup : DBObject
    {
        internal const string AllPointsName = "_All Points";
        [JsonProperty] public string Name { get; set; } = "";
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string Description { get; set; } = "";
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string IncludeNumbers { get; set; } = "";
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string CustomClassification { get; set; }
        public bool IsAllPoints => Name == AllPointsName;
        public void SetQuery(StandardPointGroupQuery query) => IncludeNumbers = query.IncludeNumbers ?? "";
        public void UseCustomClassification(string name)
        {
            if (!new UDPClassificationCollection(Database).Contains(name)) throw new ArgumentException("no UDP classification " + name);
            CustomClassification = name;
        }
        /// <summary>The numbers of the points the group's query includes, ascending.</summary>
        public uint[] GetPointNumbers()
        {
            var q = new StandardPointGroupQuery { IncludeNumbers = IncludeNumbers };
            return Database.AllObjects.OfType<CogoPoint>().Where(p => !p.IsErased && (IsAllPoints || q.Includes(p.PointNumber)))
                .Select(p => p.PointNumber).OrderBy(n => n).ToArray();
        }
        public override string Describe() => "\"" + Name + "\"" + (string.IsNullOrEmpty(Description) ? "" : " desc=\"" + Description.Replace("\r\n", " / ") + "\"")
            + " points=" + string.Join(",", GetPointNumbers()) + (CustomClassification != null ? " classification=" + CustomClassification : "");
    }

    /// <summary>The drawing's point groups; "_All Points" is always there.</summary>
    public class PointGroupCollection : IEnumerable
    {
        readonly Database db;
        internal PointGroupCollection(Database db)
        {
            this.db = db;
            if (!Contains(PointGroup.AllPointsName)) db.AddObject(new PointGroup { Name = PointGroup.AllPointsName }, db.NamedObjectsDictionaryId);
        }
        IEnumerable<PointGroup> Live => db.AllObjects.OfType<PointGroup>().Where(g => !g.IsErased);
        public int Count => Live.Count();
        public bool Contains(string name) => Live.Any(g => string.Equals(g.Name, name, StringComparison.OrdinalIgnoreCase));
        public ObjectId this[string name] => Live.FirstOrDefault(g => string.Equals(g.Name, name, StringComparison.OrdinalIgnoreCase))?.ObjectId ?? throw new ArgumentException("no point group " + name);
        public ObjectId AllPointsPointGroupId => this[PointGroup.AllPointsName];
        public ObjectId Add(string name)
        {
            if (Contains(name)) throw new ArgumentException("duplicate point group name: " + name);
            return db.AddObject(new PointGroup { Name = name }, db.NamedObjectsDictionaryId);
        }
        public IEnumerator GetEnumerator() => Live.Select(g => g.ObjectId).ToList().GetEnumerator();
    }

    // ---- user-defined properties ----

    public enum AttributeTypeInfoDoubleDataType { Normal = 0 }

    public abstract class AttributeTypeInfo
    {
        protected AttributeTypeInfo(string name) { Name = name; }
        public string Name { get; }
        public string Description { get; set; } = "";
    }
    public class AttributeTypeInfoDouble : AttributeTypeInfo
    {
        public AttributeTypeInfoDouble(string name) : base(name) { }
        public AttributeTypeInfoDoubleDataType DataType { get; set; }
        public double DefaultValue { get; set; }
        public double UpperBoundValue { get; set; } = double.MaxValue;
        public double LowerBoundValue { get; set; } = double.MinValue;
    }
    public class AttributeTypeInfoString : AttributeTypeInfo
    {
        public AttributeTypeInfoString(string name) : base(name) { }
        public string DefaultValue { get; set; } = "";
    }

    /// <summary>A UDP definition as the drawing keeps it.</summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class UDPDefinition
    {
        [JsonProperty] public string Name { get; set; }
        [JsonProperty] public string Kind { get; set; }
        [JsonProperty] public string Description { get; set; }
        [JsonProperty] public string DefaultValue { get; set; }
        [JsonProperty] public double UpperBound { get; set; }
        [JsonProperty] public double LowerBound { get; set; }
    }

    public abstract class UDP
    {
        internal UDP(UDPDefinition d) { Name = d.Name; Description = d.Description; }
        public string Name { get; }
        public string Description { get; }
    }
    public class UDPDouble : UDP
    {
        internal UDPDouble(UDPDefinition d) : base(d) { DefaultValue = double.Parse(d.DefaultValue ?? "0", CultureInfo.InvariantCulture); UpperBoundValue = d.UpperBound; LowerBoundValue = d.LowerBound; }
        public double DefaultValue { get; }
        public double UpperBoundValue { get; }
        public double LowerBoundValue { get; }
    }
    public class UDPString : UDP
    {
        internal UDPString(UDPDefinition d) : base(d) { DefaultValue = d.DefaultValue ?? ""; }
        public string DefaultValue { get; }
    }

    public class UDPClassification : DBObject
    {
        [JsonProperty] public string Name { get; set; } = "";
        [JsonProperty] public List<UDPDefinition> Definitions { get; set; } = new List<UDPDefinition>();
        public IEnumerable<UDP> UDPs => Definitions.Select(d => d.Kind == "Double" ? (UDP)new UDPDouble(d) : new UDPString(d)).ToList();
        UDPDefinition Add(AttributeTypeInfo info, string kind, string def, double lo, double hi)
        {
            if (Definitions.Any(d => d.Name == info.Name)) throw new ArgumentException("duplicate UDP name: " + info.Name);
            var d = new UDPDefinition { Name = info.Name, Kind = kind, Description = info.Description, DefaultValue = def, LowerBound = lo, UpperBound = hi };
            Definitions.Add(d);
            return d;
        }
        public UDPDouble CreateUDP(AttributeTypeInfoDouble info) =>
            new UDPDouble(Add(info, "Double", info.DefaultValue.ToString("R", CultureInfo.InvariantCulture), info.LowerBoundValue, info.UpperBoundValue));
        public UDPString CreateUDP(AttributeTypeInfoString info) => new UDPString(Add(info, "String", info.DefaultValue, 0, 0));
        public override string Describe() => "\"" + Name + "\" " + string.Join(" ", Definitions.Select(d => d.Name + ":" + d.Kind + (d.Kind == "Double" ? "[" + d.LowerBound.ToString(CultureInfo.InvariantCulture) + "," + d.UpperBound.ToString(CultureInfo.InvariantCulture) + "]" : "")));
    }

    /// <summary>The drawing's UDP classifications (enumerates the classification objects).</summary>
    public class UDPClassificationCollection : IEnumerable
    {
        readonly Database db;
        internal UDPClassificationCollection(Database db) { this.db = db; }
        IEnumerable<UDPClassification> Live => db.AllObjects.OfType<UDPClassification>().Where(c => !c.IsErased);
        public int Count => Live.Count();
        public bool Contains(string name) => Live.Any(c => c.Name == name);
        public UDPClassification this[string name] => Live.FirstOrDefault(c => c.Name == name) ?? throw new ArgumentException("no UDP classification " + name);
        /// <summary>A new classification; a name already used throws.</summary>
        public UDPClassification Add(string name)
        {
            if (Contains(name)) throw new ArgumentException("duplicate UDP classification name: " + name);
            var c = new UDPClassification { Name = name };
            db.AddObject(c, db.NamedObjectsDictionaryId);
            return c;
        }
        public IEnumerator GetEnumerator() => Live.ToList().GetEnumerator();
    }
}

namespace Autodesk.Civil.ApplicationServices
{
    public partial class CivilDocument
    {
        public CogoPointCollection CogoPoints => new CogoPointCollection(Database);
        public PointGroupCollection PointGroups => new PointGroupCollection(Database);
        public UDPClassificationCollection PointUDPClassifications => new UDPClassificationCollection(Database);
    }
}
