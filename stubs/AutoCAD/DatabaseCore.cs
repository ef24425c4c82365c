// Stand-in for the core of Autodesk.AutoCAD.DatabaseServices (AcDbMgd): object ids and handles, objects,
// transactions and the database that keeps every object by handle.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Runtime;
using Newtonsoft.Json;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum OpenMode { ForRead = 0, ForWrite = 1, ForNotify = 2 }

    public struct Handle
    {
        public Handle(long value) { Value = value; }
        public long Value { get; }
        public override string ToString() => Value.ToString("X");
        public static Handle Parse(string hex) => new Handle(Convert.ToInt64(hex, 16));
        public static bool operator ==(Handle a, Handle b) => a.Value == b.Value;
        public static bool operator !=(Handle a, Handle b) => a.Value != b.Value;
        public override bool Equals(object o) => o is Handle h && h.Value == Value;
        public override int GetHashCode() => Value.GetHashCode();
    }

    public struct ObjectId : IComparable<ObjectId>
    {
        internal ObjectId(Database db, long handle) { Database = db; handle_ = handle; }
        readonly long handle_;
        public static ObjectId Null => default(ObjectId);
        public Database Database { get; }
        public Handle Handle => new Handle(handle_);
        public bool IsNull => handle_ == 0;
        public bool IsValid => Database != null && Database.Contains(handle_);
        public bool IsErased => IsValid && Database.Find(handle_).IsErased;
        public RXClass ObjectClass => IsValid ? RXClass.GetClass(Database.Find(handle_).GetType()) : null;
        public DBObject GetObject(OpenMode mode) => GetObject(mode, false);
        public DBObject GetObject(OpenMode mode, bool openErased) => GetObject(mode, openErased, false);
        /// <summary>
        /// No transaction is needed, and mode and forceOpenOnLockedLayer are ignored. The
        /// database's own object comes back and may be changed even when opened ForRead. AutoCAD
        /// opens through the top transaction and refuses changes to an object not opened ForWrite.
        /// </summary>
        public DBObject GetObject(OpenMode mode, bool openErased, bool forceOpenOnLockedLayer)
        {
            if (IsNull) throw new Runtime.Exception(ErrorStatus.NullObjectId);
            var o = Database?.Find(handle_) ?? throw new Runtime.Exception(ErrorStatus.InvalidInput);
            if (o.IsErased && !openErased) throw new Runtime.Exception(ErrorStatus.WasErased);
            return o;
        }
        [Obsolete("Use a transaction")]
        public DBObject Open(OpenMode mode) => GetObject(mode);
        public int CompareTo(ObjectId other) => handle_.CompareTo(other.handle_);
        public static bool operator ==(ObjectId a, ObjectId b) => a.handle_ == b.handle_ && (a.handle_ == 0 || a.Database == b.Database);
        public static bool operator !=(ObjectId a, ObjectId b) => !(a == b);
        public static bool operator <(ObjectId a, ObjectId b) => a.handle_ < b.handle_;
        public static bool operator >(ObjectId a, ObjectId b) => a.handle_ > b.handle_;
        public override bool Equals(object o) => o is ObjectId id && id == this;
        public override int GetHashCode() => handle_.GetHashCode();
        public override string ToString() => "(" + handle_ + ")";
    }

    public class ObjectIdCollection : IList, IEnumerable<ObjectId>
    {
        readonly List<ObjectId> items = new List<ObjectId>();
        public ObjectIdCollection() { }
        public ObjectIdCollection(ObjectId[] ids) { items.AddRange(ids); }
        public ObjectId this[int i] { get => items[i]; set => items[i] = value; }
        object IList.this[int i] { get => items[i]; set => items[i] = (ObjectId)value; }
        public int Count => items.Count;
        public int Add(ObjectId id) { items.Add(id); return items.Count - 1; }
        int IList.Add(object o) => Add((ObjectId)o);
        public void Insert(int i, ObjectId id) => items.Insert(i, id);
        void IList.Insert(int i, object o) => Insert(i, (ObjectId)o);
        public bool Contains(ObjectId id) => items.Contains(id);
        bool IList.Contains(object o) => o is ObjectId id && Contains(id);
        public int IndexOf(ObjectId id) => items.IndexOf(id);
        int IList.IndexOf(object o) => o is ObjectId id ? IndexOf(id) : -1;
        public void Remove(ObjectId id) => items.Remove(id);
        void IList.Remove(object o) { if (o is ObjectId id) Remove(id); }
        public void RemoveAt(int i) => items.RemoveAt(i);
        public void Clear() => items.Clear();
        public void CopyTo(ObjectId[] array, int index) => items.CopyTo(array, index);
        void ICollection.CopyTo(Array array, int index) => ((ICollection)items).CopyTo(array, index);
        public bool IsReadOnly => false;
        public bool IsFixedSize => false;
        public bool IsSynchronized => false;
        public object SyncRoot => this;
        public IEnumerator<ObjectId> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
    }

    public class DBObjectCollection : List<DBObject>, IDisposable
    {
        public void Dispose() { }
    }

    /// <summary>Every object the database keeps. Members marked [JsonProperty] are written to the drawing file.</summary>
    [JsonObject(MemberSerialization.OptIn)]
    public abstract class DBObject : Drawable
    {
        internal long handle;
        public Database Database { get; internal set; }
        public ObjectId ObjectId => Database == null ? ObjectId.Null : new ObjectId(Database, handle);
        public override ObjectId Id => ObjectId;
        public Handle Handle => new Handle(handle);
        [JsonProperty("owner", Order = -8)]
        public ObjectId OwnerId { get; set; }
        public bool IsErased { get; private set; }
        public override bool IsPersistent => Database != null;
        public bool IsModified { get; internal set; }
        public void Erase() => Erase(true);
        public virtual void Erase(bool erasing)
        {
            IsErased = erasing;
            if (Database != null) Database.OnErased(this, erasing);
        }
        /// <summary>
        /// These do nothing here. In AutoCAD, UpgradeOpen switches a read-open object to write,
        /// Close keeps the changes made since Open, and Cancel drops them.
        /// </summary>
        public void UpgradeOpen() { }
        public void Close() { }
        public void Cancel() { }
        /// <summary>Called after the object was read from the drawing file.</summary>
        protected internal virtual void OnLoaded() { }
        public virtual DBObject Clone() => (DBObject)MemberwiseClone();
        public event EventHandler Modified;
        internal void RaiseModified() => Modified?.Invoke(this, EventArgs.Empty);
        public override string ToString() => GetType().Name + " " + Handle;
        /// <summary>Short text of what the object holds, for the host's LIST.</summary>
        public virtual string Describe() => "";
    }

    public class TransactionManager : RXObject
    {
        readonly Database db;
        internal readonly List<Transaction> open = new List<Transaction>();
        internal TransactionManager(Database db) { this.db = db; }
        public Transaction StartTransaction() { var t = new Transaction(db, this); open.Add(t); return t; }
        public Transaction StartOpenCloseTransaction() { var t = new OpenCloseTransaction(db, this); open.Add(t); return t; }
        public Transaction TopTransaction => open.LastOrDefault();
        /// <summary>
        /// Like ObjectId.GetObject, these work with no transaction started, unlike AutoCAD.
        /// </summary>
        public DBObject GetObject(ObjectId id, OpenMode mode) => id.GetObject(mode);
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased) => id.GetObject(mode, openErased);
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased, bool forceOpenOnLockedLayer) => id.GetObject(mode, openErased);
        public void AddNewlyCreatedDBObject(DBObject obj, bool add) => TopTransaction?.AddNewlyCreatedDBObject(obj, add);
        /// <summary>
        /// Both do nothing here; in AutoCAD they queue and flush display updates.
        /// </summary>
        public void QueueForGraphicsFlush() { }
        public void FlushGraphics() { }
    }

    /// <summary>Objects are the database's own (no copies); Abort, or Dispose without Commit, erases the
    /// objects this transaction added.</summary>
    public class Transaction : RXObject, IDisposable
    {
        readonly Database db; readonly TransactionManager tm;
        readonly List<DBObject> added = new List<DBObject>();
        bool ended;
        internal Transaction(Database db, TransactionManager tm) { this.db = db; this.tm = tm; }
        public TransactionManager TransactionManager => tm;
        public DBObject GetObject(ObjectId id, OpenMode mode) => Track(id.GetObject(mode), mode);
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased) => Track(id.GetObject(mode, openErased), mode);
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased, bool forceOpenOnLockedLayer) => Track(id.GetObject(mode, openErased), mode);
        public void AddNewlyCreatedDBObject(DBObject obj, bool add) { if (add) added.Add(obj); }
        /// <summary>Blocks opened for write here, with their entities at that time: Abort takes back what was appended since.</summary>
        readonly List<KeyValuePair<BlockTableRecord, HashSet<long>>> written = new List<KeyValuePair<BlockTableRecord, HashSet<long>>>();
        DBObject Track(DBObject o, OpenMode mode)
        {
            if (mode == OpenMode.ForWrite && o is BlockTableRecord b && !written.Any(w => w.Key == b))
                written.Add(new KeyValuePair<BlockTableRecord, HashSet<long>>(b, new HashSet<long>(b.entities)));
            return o;
        }
        public void Commit() { ended = true; tm.open.Remove(this); }
        /// <summary>
        /// Undoes only additions: objects passed to AddNewlyCreatedDBObject and entities appended
        /// to blocks opened ForWrite here are erased, but changed properties stay. AutoCAD's Abort
        /// rolls back every change made in the transaction.
        /// </summary>
        public void Abort()
        {
            if (ended) return;
            ended = true; tm.open.Remove(this);
            foreach (var o in added) if (!o.IsErased) o.Erase();
            foreach (var w in written)
                foreach (var h in w.Key.entities.Where(h => !w.Value.Contains(h)).ToList()) { var o = db.Find(h); if (o != null && !o.IsErased) o.Erase(); }
        }
        public new void Dispose() { Abort(); base.Dispose(); }
        void IDisposable.Dispose() => Dispose();
    }

    public class OpenCloseTransaction : Transaction
    {
        internal OpenCloseTransaction(Database db, TransactionManager tm) : base(db, tm) { }
    }

    public enum DwgVersion { Current = 33, AC1032 = 33, AC1027 = 31, AC1024 = 29, AC1021 = 27, AC1015 = 23, Newest = 33 }
    public enum FileOpenMode { OpenForReadAndReadShare = 1, OpenForReadAndWriteNoShare = 2, OpenForReadAndAllShare = 3, OpenTryForReadShare = 4 }
    public enum UnitsValue { Undefined = 0, Inches = 1, Feet = 2, Miles = 3, Millimeters = 4, Centimeters = 5, Meters = 6, Kilometers = 7 }

    public class ObjectEventArgs : EventArgs
    {
        public ObjectEventArgs(DBObject o) { DBObject = o; }
        public DBObject DBObject { get; }
    }
    public class ObjectErasedEventArgs : ObjectEventArgs
    {
        public ObjectErasedEventArgs(DBObject o, bool erased) : base(o) { Erased = erased; }
        public bool Erased { get; }
    }
    public delegate void ObjectEventHandler(object sender, ObjectEventArgs e);
    public delegate void ObjectErasedEventHandler(object sender, ObjectErasedEventArgs e);

    public static class HostApplicationServices
    {
        public static Database WorkingDatabase { get; set; }
        public static HostApplicationServicesCurrent Current { get; } = new HostApplicationServicesCurrent();
    }
    public class HostApplicationServicesCurrent
    {
        /// <summary>The product's machine registry key (AutoCAD Civil 3D 2023, Japanese: R24.2, ACAD-6100:411).</summary>
        public string MachineRegistryProductRootKey => @"SOFTWARE\Autodesk\AutoCAD\R24.2\ACAD-6100:411";
    }
}
