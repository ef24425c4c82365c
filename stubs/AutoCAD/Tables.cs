// Stand-in for the symbol tables, dictionaries and result buffers of Autodesk.AutoCAD.DatabaseServices (AcDbMgd).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Newtonsoft.Json;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract class SymbolTable : DBObject, IEnumerable
    {
        internal readonly List<long> records = new List<long>();
        internal abstract Type RecordType { get; }
        /// <summary>
        /// Live drops erased records, so Has and the name indexer treat an erased record's name as
        /// absent here; in AutoCAD, Has and the indexer can still find an erased record by that
        /// name.
        /// </summary>
        IEnumerable<SymbolTableRecord> Live => records.Select(h => (SymbolTableRecord)Database.Find(h)).Where(r => !r.IsErased);
        public bool Has(string name) => Live.Any(r => string.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase));
        public bool Has(ObjectId id) => Live.Any(r => r.ObjectId == id);
        public ObjectId this[string name]
        {
            get
            {
                var r = Live.FirstOrDefault(x => string.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase));
                if (r == null) throw new Runtime.Exception(ErrorStatus.KeyNotFound, name);
                return r.ObjectId;
            }
        }
        public ObjectId Add(SymbolTableRecord record) => Add(record, 0);
        internal ObjectId Add(SymbolTableRecord record, long handle)
        {
            if (Database == null) throw new Runtime.Exception(ErrorStatus.NotInDatabase);
            if (Has(record.Name)) throw new Runtime.Exception(ErrorStatus.DuplicateRecordName, record.Name);
            var id = Database.AddObject(record, ObjectId, handle);
            records.Add(record.handle);
            if (record is BlockTableRecord b) b.AppendPending();
            return id;
        }
        public IncludingErasedEnumerable IncludingErased => new IncludingErasedEnumerable(records.Select(h => new ObjectId(Database, h)).ToList());
        public IEnumerator GetEnumerator() => Live.Select(r => r.ObjectId).ToList().GetEnumerator();
        public class IncludingErasedEnumerable : IEnumerable
        {
            readonly List<ObjectId> ids;
            internal IncludingErasedEnumerable(List<ObjectId> ids) { this.ids = ids; }
            public IEnumerator GetEnumerator() => ids.GetEnumerator();
        }
    }

    public abstract class SymbolTableRecord : DBObject
    {
        [JsonProperty(Order = -7)]
        public string Name { get; set; } = "";
        public override string Describe() => "\"" + Name + "\"";
    }

    public class LayerTable : SymbolTable { internal override Type RecordType => typeof(LayerTableRecord); }
    public class LayerTableRecord : SymbolTableRecord
    {
        [JsonProperty] public Color Color { get; set; } = Color.FromColorIndex(ColorMethod.ByAci, 7);
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public bool IsOff { get; set; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public bool IsFrozen { get; set; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public bool IsLocked { get; set; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public bool IsPlottable { get; set; } = true;
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string Description { get; set; }
        public LineWeight LineWeight { get; set; } = LineWeight.ByLineWeightDefault;
        public Transparency Transparency { get; set; }
        public override string Describe() => base.Describe() + " color=" + Color;
    }

    public class BlockTable : SymbolTable { internal override Type RecordType => typeof(BlockTableRecord); }
    public class BlockTableRecord : SymbolTableRecord, IEnumerable
    {
        public const string ModelSpace = "*Model_Space";
        public const string PaperSpace = "*Paper_Space";
        internal readonly List<long> entities = new List<long>();
        [JsonProperty] public Point3d Origin { get; set; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string Comments { get; set; }
        public bool IsLayout => Name.StartsWith("*Model_Space") || Name.StartsWith("*Paper_Space");
        public ObjectId AppendEntity(Entity entity)
        {
            // A block not in a database keeps the entity until the block is added to one.
            if (Database == null) { pending.Add(entity); return ObjectId.Null; }
            var id = Database.AddObject(entity, ObjectId);
            entities.Add(entity.handle);
            return id;
        }
        readonly List<Entity> pending = new List<Entity>();
        internal void AppendPending() { foreach (var e in pending) if (e.Database == null) AppendEntity(e); pending.Clear(); }
        internal void Attach(Entity e) { if (!entities.Contains(e.handle)) entities.Add(e.handle); }
        public BlockTableRecordEnumerator GetEnumerator() => new BlockTableRecordEnumerator(entities.Where(h => !Database.Find(h).IsErased).Select(h => new ObjectId(Database, h)).ToList());
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        public IEnumerable IncludingErased => entities.Select(h => new ObjectId(Database, h)).ToList();
    }

    /// <summary>Enumerates a block's entities as ObjectIds (so foreach with var yields ObjectId, as in AutoCAD).</summary>
    public class BlockTableRecordEnumerator : IEnumerator
    {
        readonly List<ObjectId> ids; int i = -1;
        internal BlockTableRecordEnumerator(List<ObjectId> ids) { this.ids = ids; }
        public ObjectId Current => ids[i];
        object IEnumerator.Current => Current;
        public bool MoveNext() => ++i < ids.Count;
        public void Reset() => i = -1;
    }

    public class TextStyleTable : SymbolTable { internal override Type RecordType => typeof(TextStyleTableRecord); }
    public class TextStyleTableRecord : SymbolTableRecord
    {
        [JsonProperty] public string FileName { get; set; } = "";
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string BigFontFileName { get; set; } = "";
        [JsonProperty] public double TextSize { get; set; }
        [JsonProperty] public double XScale { get; set; } = 1.0;
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public double ObliquingAngle { get; set; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public bool IsVertical { get; set; }
        public GraphicsInterface.FontDescriptor Font { get; set; }
    }

    public class LinetypeTable : SymbolTable { internal override Type RecordType => typeof(LinetypeTableRecord); }
    public class LinetypeTableRecord : SymbolTableRecord
    {
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string AsciiDescription { get; set; }
    }
    public class RegAppTable : SymbolTable { internal override Type RecordType => typeof(RegAppTableRecord); }
    public class RegAppTableRecord : SymbolTableRecord { }
    public class ViewTable : SymbolTable { internal override Type RecordType => typeof(ViewTableRecord); }
    public class DimStyleTable : SymbolTable { internal override Type RecordType => typeof(DimStyleTableRecord); }
    public class DimStyleTableRecord : SymbolTableRecord { }
    public class UcsTable : SymbolTable { internal override Type RecordType => typeof(UcsTableRecord); }
    public class UcsTableRecord : SymbolTableRecord { }

    public abstract class AbstractViewTableRecord : SymbolTableRecord
    {
        public Point2d CenterPoint { get; set; }
        public double Height { get; set; } = 100;
        public double Width { get; set; } = 100;
        public Point3d Target { get; set; }
        public Vector3d ViewDirection { get; set; } = Vector3d.ZAxis;
        public double ViewTwist { get; set; }
        /// <summary>The orthographic view the direction looks along (none when oblique).</summary>
        public OrthographicView ViewOrthographic
        {
            get
            {
                var d = ViewDirection;
                if (d.X == 0 && d.Y == 0) return d.Z > 0 ? OrthographicView.TopView : d.Z < 0 ? OrthographicView.BottomView : OrthographicView.NonOrthoView;
                if (d.Z == 0 && d.X == 0) return d.Y > 0 ? OrthographicView.BackView : OrthographicView.FrontView;
                if (d.Z == 0 && d.Y == 0) return d.X > 0 ? OrthographicView.RightView : OrthographicView.LeftView;
                return OrthographicView.NonOrthoView;
            }
        }
    }
    public enum OrthographicView { NonOrthoView = 0, TopView = 1, BottomView = 2, FrontView = 3, BackView = 4, LeftView = 5, RightView = 6 }
    public class ViewTableRecord : AbstractViewTableRecord { }

    public enum LineWeight { ByLineWeightDefault = -3, ByBlock = -2, ByLayer = -1, LineWeight000 = 0, LineWeight005 = 5, LineWeight009 = 9, LineWeight013 = 13, LineWeight015 = 15, LineWeight018 = 18, LineWeight020 = 20, LineWeight025 = 25, LineWeight030 = 30, LineWeight035 = 35, LineWeight040 = 40, LineWeight050 = 50, LineWeight053 = 53, LineWeight060 = 60, LineWeight070 = 70, LineWeight080 = 80, LineWeight090 = 90, LineWeight100 = 100 }
    public struct Transparency
    {
        public Transparency(byte alpha) { Alpha = alpha; }
        public byte Alpha { get; }
    }

    public class DBDictionary : DBObject, IEnumerable
    {
        [JsonProperty] internal Dictionary<string, ObjectId> entries = new Dictionary<string, ObjectId>(StringComparer.OrdinalIgnoreCase);
        public bool Contains(string key) => entries.TryGetValue(key, out var id) && !id.IsErased;
        public bool Contains(ObjectId id) => entries.ContainsValue(id);
        public ObjectId GetAt(string key) => Contains(key) ? entries[key] : throw new Runtime.Exception(ErrorStatus.KeyNotFound, key);
        public ObjectId SetAt(string key, DBObject value)
        {
            if (Database == null) throw new Runtime.Exception(ErrorStatus.NotInDatabase);
            var id = Database.AddObject(value, ObjectId);
            entries[key] = id;
            return id;
        }
        public ObjectId Remove(string key) { var id = GetAt(key); entries.Remove(key); return id; }
        public void Remove(ObjectId id) { foreach (var k in entries.Where(kv => kv.Value == id).Select(kv => kv.Key).ToList()) entries.Remove(k); }
        public int Count => entries.Count(kv => !kv.Value.IsErased);
        public IEnumerator GetEnumerator() => entries.Where(kv => !kv.Value.IsErased).Select(kv => new DBDictionaryEntry(kv.Key, kv.Value)).ToList().GetEnumerator();
        public override string Describe() => string.Join(", ", entries.Keys);
    }

    public struct DBDictionaryEntry
    {
        public DBDictionaryEntry(string key, ObjectId value) { Key = key; Value = value; }
        public string Key { get; }
        public ObjectId Value { get; }
    }

    public enum DxfCode
    {
        Invalid = -9999, Operator = -4, Start = 0, Text = 1, XRefPath = 1, BlockName = 2, AttributeTag = 2, ShapeName = 2, SymbolTableName = 2, Handle = 5, LinetypeName = 6, TextStyleName = 7, LayerName = 8,
        XCoordinate = 10, YCoordinate = 20, ZCoordinate = 30, Real = 40, TxtSize = 40, Int16 = 70, Int32 = 90, Color = 62, Visibility = 60,
        ExtendedDataAsciiString = 1000, ExtendedDataRegAppName = 1001, ExtendedDataControlString = 1002, ExtendedDataLayerName = 1003, ExtendedDataBinaryChunk = 1004,
        ExtendedDataHandle = 1005, ExtendedDataXCoordinate = 1010, ExtendedDataReal = 1040, ExtendedDataDist = 1041, ExtendedDataScale = 1042, ExtendedDataInteger16 = 1070, ExtendedDataInteger32 = 1071,
        SoftPointerId = 330, HardPointerId = 340, SubclassDataMarker = 100,
    }

    public struct TypedValue
    {
        public TypedValue(int typeCode) : this(typeCode, null) { }
        [JsonConstructor]
        public TypedValue(int typeCode, object value) { TypeCode = (short)typeCode; Value = value; }
        public short TypeCode { get; }
        public object Value { get; }
        public override string ToString() => "(" + TypeCode + "," + Value + ")";
    }

}
