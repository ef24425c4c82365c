// Stand-in for Autodesk.AutoCAD.DatabaseServices.Database (AcDbMgd): keeps every object by handle, with the
// symbol tables, the named objects dictionary, header variables and the drawing's custom properties.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Database : Runtime.DisposableWrapper
    {
        readonly Dictionary<long, DBObject> objects = new Dictionary<long, DBObject>();
        long nextHandle = 0x100;

        public Database() : this(true, true) { }
        /// <summary>
        /// Both arguments are ignored. Every database gets the default tables, layer "0", the
        /// Standard text and dimension styles, and the model and paper space blocks. In AutoCAD,
        /// buildDefaultDrawing false gives an empty database meant for ReadDwgFile.
        /// </summary>
        public Database(bool buildDefaultDrawing, bool noDocument)
        {
            TransactionManager = new TransactionManager(this);
            BlockTableId = AddObject(new BlockTable(), ObjectId.Null, 1);
            LayerTableId = AddObject(new LayerTable(), ObjectId.Null, 2);
            TextStyleTableId = AddObject(new TextStyleTable(), ObjectId.Null, 3);
            LinetypeTableId = AddObject(new LinetypeTable(), ObjectId.Null, 5);
            RegAppTableId = AddObject(new RegAppTable(), ObjectId.Null, 9);
            ViewTableId = AddObject(new ViewTable(), ObjectId.Null, 6);
            DimStyleTableId = AddObject(new DimStyleTable(), ObjectId.Null, 0xA);
            UcsTableId = AddObject(new UcsTable(), ObjectId.Null, 7);
            NamedObjectsDictionaryId = AddObject(new DBDictionary(), ObjectId.Null, 0xC);
            var bt = (BlockTable)Find(1);
            bt.Add(new BlockTableRecord { Name = BlockTableRecord.PaperSpace }, 0x1E);
            CurrentSpaceId = bt.Add(new BlockTableRecord { Name = BlockTableRecord.ModelSpace }, 0x1F);
            Clayer = ((LayerTable)Find(2)).Add(new LayerTableRecord { Name = "0", Color = Colors.Color.FromColorIndex(Colors.ColorMethod.ByAci, 7) }, 0x10);
            Textstyle = ((TextStyleTable)Find(3)).Add(new TextStyleTableRecord { Name = "Standard", FileName = "txt" }, 0x11);
            var lt = (LinetypeTable)Find(5);
            lt.Add(new LinetypeTableRecord { Name = "ByBlock" }, 0x14);
            Celtype = lt.Add(new LinetypeTableRecord { Name = "ByLayer" }, 0x15);
            lt.Add(new LinetypeTableRecord { Name = "Continuous" }, 0x16);
            ((RegAppTable)Find(9)).Add(new RegAppTableRecord { Name = "ACAD" }, 0x12);
            ((DimStyleTable)Find(0xA)).Add(new DimStyleTableRecord { Name = "Standard" }, 0x27);
            if (HostApplicationServices.WorkingDatabase == null) HostApplicationServices.WorkingDatabase = this;
        }

        public TransactionManager TransactionManager { get; }
        public ObjectId BlockTableId { get; }
        public ObjectId LayerTableId { get; }
        public ObjectId TextStyleTableId { get; }
        public ObjectId LinetypeTableId { get; }
        public ObjectId RegAppTableId { get; }
        public ObjectId ViewTableId { get; }
        public ObjectId DimStyleTableId { get; }
        public ObjectId UcsTableId { get; }
        public ObjectId NamedObjectsDictionaryId { get; }
        public ObjectId CurrentSpaceId { get; set; }
        public ObjectId Clayer { get; set; }
        public ObjectId Textstyle { get; set; }
        public ObjectId Celtype { get; set; }
        public string Filename { get; set; } = "";
        public double Dimscale { get; set; } = 1.0;
        public double Textsize { get; set; } = 2.5;
        public UnitsValue Insunits { get; set; } = UnitsValue.Meters;
        public int Luprec { get; set; } = 4;
        /// <summary>
        /// Extmin and Extmax are worked out from the model-space entities on every read, and give a
        /// default Extents3d when no entity has extents. In AutoCAD they are stored header values,
        /// which an empty drawing leaves at 1e20 and -1e20.
        /// </summary>
        public Point3d Extmin => Extents().MinPoint;
        public Point3d Extmax => Extents().MaxPoint;
        public Point3d Pextmin => SpaceExtents(0x1E).MinPoint;
        public Point3d Pextmax => SpaceExtents(0x1E).MaxPoint;
        public bool TileMode { get; set; } = true;
        public Point2d Limmin { get; set; } = new Point2d(0, 0);
        public Point2d Limmax { get; set; } = new Point2d(420, 297);
        public DatabaseSummaryInfo SummaryInfo { get; set; } = new DatabaseSummaryInfo();

        /// <summary>
        /// createIfNotFound and identifier are ignored, so an unknown handle always gives
        /// ObjectId.Null. AutoCAD makes a new id for an unknown handle when createIfNotFound is
        /// true.
        /// </summary>
        public ObjectId GetObjectId(bool createIfNotFound, Handle handle, int identifier) =>
            Contains(handle.Value) ? new ObjectId(this, handle.Value) : ObjectId.Null;
        public bool TryGetObjectId(Handle handle, out ObjectId id)
        {
            id = GetObjectId(false, handle, 0);
            return !id.IsNull;
        }

        internal bool Contains(long handle) => objects.ContainsKey(handle);
        internal DBObject Find(long handle) => objects.TryGetValue(handle, out var o) ? o : null;
        /// <summary>Every object the database holds, erased ones included, in handle order.</summary>
        public IEnumerable<DBObject> AllObjects => objects.Values.OrderBy(o => o.handle).ToList();

        /// <summary>Makes the object database-resident under a new handle (or the given one).</summary>
        public ObjectId AddObject(DBObject obj, ObjectId owner, long handle = 0)
        {
            if (obj.Database == this) return obj.ObjectId;
            if (handle == 0 || objects.ContainsKey(handle)) handle = nextHandle;
            nextHandle = Math.Max(nextHandle, handle + 1);
            obj.handle = handle;
            obj.Database = this;
            obj.OwnerId = owner;
            objects[handle] = obj;
            if (!loading) ObjectAppended?.Invoke(this, new ObjectEventArgs(obj));
            return obj.ObjectId;
        }
        bool loading;
        internal void SetLoading(bool b) => loading = b;

        internal void OnErased(DBObject o, bool erased) { if (!loading) ObjectErased?.Invoke(this, new ObjectErasedEventArgs(o, erased)); }

        public event ObjectEventHandler ObjectAppended;
        public event ObjectEventHandler ObjectModified;
        public event ObjectErasedEventHandler ObjectErased;
        public event EventHandler BeginSave;
        public event EventHandler SaveComplete;

        /// <summary>Extents of every entity in model space.</summary>
        public Extents3d Extents()
        {
            var ext = new Extents3d(); bool any = false;
            var ms = (BlockTableRecord)Find(0x1F);
            foreach (ObjectId id in ms)
            {
                if (!(id.GetObject(OpenMode.ForRead) is Entity e)) continue;
                try { var b = e.GeometricExtents; if (!any) ext = b; else ext.AddExtents(b); any = true; } catch (Runtime.Exception) { }
            }
            return ext;
        }
        /// <summary>Extents of every entity in the block record with the given handle (0x1E: paper space).</summary>
        Extents3d SpaceExtents(long btrHandle)
        {
            var ext = new Extents3d(); bool any = false;
            foreach (ObjectId id in (BlockTableRecord)Find(btrHandle))
            {
                if (!(id.GetObject(OpenMode.ForRead) is Entity e)) continue;
                try { var b = e.GeometricExtents; if (!any) ext = b; else ext.AddExtents(b); any = true; } catch (Runtime.Exception) { }
            }
            return ext;
        }

        /// <summary>
        /// Writes the JSON drawing file of DrawingFile rather than a DWG, and ignores version.
        /// </summary>
        public void SaveAs(string fileName, DwgVersion version) { BeginSave?.Invoke(this, EventArgs.Empty); DrawingFile.Save(this, fileName); Filename = fileName; SaveComplete?.Invoke(this, EventArgs.Empty); }
        public void SaveAs(string fileName, bool bBakAndRename, DwgVersion version, object security) => SaveAs(fileName, version);
        public void ReadDwgFile(string fileName, System.IO.FileShare share, bool allowCPConversion, string password) => ReadDwgFile(fileName, FileOpenMode.OpenForReadAndAllShare, allowCPConversion, password);
        /// <summary>
        /// Reads that JSON file instead of a DWG, on top of the default objects this database
        /// already holds. mode, allowCPConversion and password are ignored.
        /// </summary>
        public void ReadDwgFile(string fileName, FileOpenMode mode, bool allowCPConversion, string password)
        {
            DrawingFile.LoadInto(this, fileName);
            Filename = fileName;
        }

        internal void BeginLoad() => loading = true;
        internal void EndLoad() => loading = false;
    }

    public class DatabaseSummaryInfo
    {
        public string Title { get; set; } = "";
        public string Subject { get; set; } = "";
        public string Author { get; set; } = "";
        public string Keywords { get; set; } = "";
        public string Comments { get; set; } = "";
        public string LastSavedBy { get; set; } = "";
        public string RevisionNumber { get; set; } = "";
        public string HyperlinkBase { get; set; } = "";
        /// <summary>The drawing's custom properties, in the order they were added.</summary>
        public List<KeyValuePair<string, string>> Custom { get; set; } = new List<KeyValuePair<string, string>>();
        [Newtonsoft.Json.JsonIgnore]
        public System.Collections.IDictionaryEnumerator CustomProperties
        {
            get
            {
                var d = new System.Collections.Specialized.OrderedDictionary();
                foreach (var kv in Custom) d[kv.Key] = kv.Value;
                return d.GetEnumerator();
            }
        }
    }

    public class DatabaseSummaryInfoBuilder
    {
        readonly DatabaseSummaryInfo info;
        public DatabaseSummaryInfoBuilder() { info = new DatabaseSummaryInfo(); }
        public DatabaseSummaryInfoBuilder(DatabaseSummaryInfo source)
        {
            info = new DatabaseSummaryInfo
            {
                Title = source.Title, Subject = source.Subject, Author = source.Author, Keywords = source.Keywords, Comments = source.Comments,
                LastSavedBy = source.LastSavedBy, RevisionNumber = source.RevisionNumber, HyperlinkBase = source.HyperlinkBase,
                Custom = new List<KeyValuePair<string, string>>(source.Custom),
            };
        }
        public string Title { get => info.Title; set => info.Title = value; }
        public string Subject { get => info.Subject; set => info.Subject = value; }
        public string Author { get => info.Author; set => info.Author = value; }
        public string Keywords { get => info.Keywords; set => info.Keywords = value; }
        public string Comments { get => info.Comments; set => info.Comments = value; }
        public CustomPropertyTable CustomPropertyTable => new CustomPropertyTable(info.Custom);
        public DatabaseSummaryInfo ToDatabaseSummaryInfo() => info;
    }

    /// <summary>A view of the custom properties list as a key/value table.</summary>
    public class CustomPropertyTable : System.Collections.IDictionary
    {
        readonly List<KeyValuePair<string, string>> list;
        internal CustomPropertyTable(List<KeyValuePair<string, string>> list) { this.list = list; }
        public object this[object key]
        {
            get { var i = list.FindIndex(kv => kv.Key == (string)key); return i < 0 ? null : list[i].Value; }
            set { var i = list.FindIndex(kv => kv.Key == (string)key); var kv2 = new KeyValuePair<string, string>((string)key, value?.ToString() ?? ""); if (i < 0) list.Add(kv2); else list[i] = kv2; }
        }
        public void Add(object key, object value) => this[key] = value;
        public bool Contains(object key) => list.Any(kv => kv.Key == (string)key);
        public void Remove(object key) => list.RemoveAll(kv => kv.Key == (string)key);
        public void Clear() => list.Clear();
        public System.Collections.ICollection Keys => list.Select(kv => kv.Key).ToList();
        public System.Collections.ICollection Values => list.Select(kv => kv.Value).ToList();
        public bool IsReadOnly => false;
        public bool IsFixedSize => false;
        public int Count => list.Count;
        public object SyncRoot => this;
        public bool IsSynchronized => false;
        public void CopyTo(Array array, int index) { }
        public System.Collections.IDictionaryEnumerator GetEnumerator()
        {
            var d = new System.Collections.Specialized.OrderedDictionary();
            foreach (var kv in list) d[kv.Key] = kv.Value;
            return d.GetEnumerator();
        }
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
