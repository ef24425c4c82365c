// Stand-in for Map 3D's object data (Autodesk.Gis.Map.ObjectData): tables of named fields whose records are
// attached to drawing objects. Each table is kept in the drawing (named objects dictionary, "MAPOD:" + name),
// so SAVE writes it and LIST prints its records by object handle.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Gis.Map.Utilities;
using Newtonsoft.Json;

namespace Autodesk.Gis.Map.ObjectData.Constants
{
    /// <summary>Spelled here as 009 spells it (ObjectData.Constants.OpenMode).</summary>
    public enum OpenMode { OpenForRead = 0, OpenForWrite = 1 }
}

namespace Autodesk.Gis.Map.ObjectData
{
    /// <summary>The drawing-resident data of one object data table.</summary>
    public class ObjectDataTableStore : DBObject
    {
        [JsonProperty] public string Name { get; set; } = "";
        [JsonProperty] public string Description { get; set; } = "";
        [JsonProperty] public List<ObjectDataField> Fields { get; set; } = new List<ObjectDataField>();
        /// <summary>Records by the handle (hex) of the object they are attached to.</summary>
        [JsonProperty] public Dictionary<string, List<List<string>>> Records { get; set; } = new Dictionary<string, List<List<string>>>();
        public override string Describe() => Name + " fields " + string.Join(",", Fields.Select(f => f.Name)) + " records " +
            string.Join(" ", Records.SelectMany(kv => kv.Value.Select(r => kv.Key + "=[" + string.Join("|", r) + "]")));
    }

    public class ObjectDataField
    {
        [JsonProperty] public string Name { get; set; }
        [JsonProperty] public string Description { get; set; }
        [JsonProperty] public string DefaultValue { get; set; }
    }

    public class Tables
    {
        internal const string Prefix = "MAPOD:";
        readonly Database db;
        internal Tables(Database db) { this.db = db; }
        DBDictionary Nod => (DBDictionary)db.NamedObjectsDictionaryId.GetObject(OpenMode.ForRead);

        public StringCollection GetTableNames()
        {
            var names = new StringCollection();
            foreach (DBDictionaryEntry e in Nod)
                if (e.Key.StartsWith(Prefix)) names.Add(e.Key.Substring(Prefix.Length));
            return names;
        }

        /// <summary>
        /// The xmlType argument is ignored in this stub, so every table is stored in the same form
        /// whatever is passed.
        /// </summary>
        public void Add(string name, FieldDefinitions fieldDefinitions, string description, bool xmlType)
        {
            if (Nod.Contains(Prefix + name)) throw new MapException(Map.Constants.ErrorCode.ErrorObjectAlreadyExists, "table exists: " + name);
            var store = new ObjectDataTableStore { Name = name, Description = description };
            for (int i = 0; i < fieldDefinitions.Count; i++)
            {
                var f = fieldDefinitions[i];
                // This stub keeps only each field's name, description and default, with no data
                // type, unlike Map 3D, whose object data fields are typed (for example integer,
                // real or character).
                store.Fields.Add(new ObjectDataField { Name = f.Name, Description = f.Description, DefaultValue = f.DefaultValue });
            }
            Nod.SetAt(Prefix + name, store);
        }

        public Table this[string name]
        {
            get
            {
                if (!Nod.Contains(Prefix + name)) throw new MapException(Map.Constants.ErrorCode.ErrorObjectNotFound, "no object data table " + name);
                return new Table((ObjectDataTableStore)Nod.GetAt(Prefix + name).GetObject(OpenMode.ForRead));
            }
        }
    }

    public class Table : IDisposable
    {
        readonly ObjectDataTableStore store;
        internal Table(ObjectDataTableStore store) { this.store = store; }
        public string Name => store.Name;

        /// <summary>The records attached to the object (index and openXRecords as in Map; all of them here).</summary>
        public Records GetObjectTableRecords(uint index, ObjectId id, Constants.OpenMode mode, bool openXRecords)
        {
            var list = new List<Record>();
            if (store.Records.TryGetValue(id.Handle.ToString(), out var rows))
                foreach (var r in rows) list.Add(new Record(r.Select(v => new MapValue(v))));
            return new Records(list) { store = store, key = id.Handle.ToString() };
        }
        public Records GetObjectTableRecords(uint index, ObjectId id, Map.Constants.OpenMode mode, bool openXRecords) =>
            GetObjectTableRecords(index, id, (Constants.OpenMode)(mode == Map.Constants.OpenMode.OpenForWrite ? 1 : 0), openXRecords);

        /// <summary>Gives the record one value per field, each set to the field's default.</summary>
        public void InitRecord(Record record) => record.Reset(store.Fields.Select(f => new MapValue(f.DefaultValue)));

        public void AddRecord(Record record, DBObject obj)
        {
            if (record.Count != store.Fields.Count) throw new MapException(Map.Constants.ErrorCode.ErrorInvalidArg, "record does not fit table " + Name);
            var key = obj.Handle.ToString();
            if (!store.Records.TryGetValue(key, out var rows)) store.Records[key] = rows = new List<List<string>>();
            // Every value is stored here as its text, so a field's type is neither checked nor
            // kept, unlike Map 3D's typed object data values.
            rows.Add(Enumerable.Range(0, record.Count).Select(i => record[i].StrValue).ToList());
        }

        public void AddRecord(Record record, ObjectId id) => AddRecord(record, id.GetObject(OpenMode.ForRead));

        /// <summary>
        /// Dispose does nothing in this stub, whereas Map 3D's managed object data classes release
        /// the native object they wrap.
        /// </summary>
        public void Dispose() { }
    }

    public class Records : IEnumerable, IDisposable
    {
        readonly List<Record> list;
        internal Records(List<Record> list) { this.list = list; }
        internal ObjectDataTableStore store; internal string key;
        /// <summary>Writes the record's values back to the row it was read from.</summary>
        public void UpdateRecord(Record record)
        {
            int i = list.IndexOf(record);
            if (i < 0 || store == null) throw new MapException(Map.Constants.ErrorCode.ErrorInvalidArg, "record is not of these records");
            store.Records[key][i] = Enumerable.Range(0, record.Count).Select(k => record[k].StrValue).ToList();
        }
        public int Count => list.Count;
        public Record this[int index] => list[index];
        public IEnumerator GetEnumerator() => list.GetEnumerator();
        public void Dispose() { }
    }

    public class Record : IDisposable
    {
        List<MapValue> values = new List<MapValue>();
        Record() { }
        internal Record(IEnumerable<MapValue> v) { values = v.ToList(); }
        public static Record Create() => new Record();
        internal void Reset(IEnumerable<MapValue> v) => values = v.ToList();
        public int Count => values.Count;
        public MapValue this[int index] => values[index];
        public void Dispose() { }
    }

    public class FieldDefinitions
    {
        readonly List<FieldDefinition> list = new List<FieldDefinition>();
        internal FieldDefinitions() { }
        public static FieldDefinitions Create() => new FieldDefinitions();
        public int Count => list.Count;
        public FieldDefinition this[int index] => list[index];
        public void AddColumn(FieldDefinition definition, int index) => list.Insert(Math.Min(index, list.Count), definition);
    }

    public class FieldDefinition
    {
        public string Name { get; private set; }
        public string Description { get; private set; }
        public string DefaultValue { get; private set; }
        public static FieldDefinition Create(string name, string description, string defaultValue) =>
            new FieldDefinition { Name = name, Description = description, DefaultValue = defaultValue };
        /// <summary>A field whose default is a number (kept, like every value, as invariant text).</summary>
        public static FieldDefinition Create(string name, string description, object defaultValue) =>
            Create(name, description, System.Convert.ToString(defaultValue, System.Globalization.CultureInfo.InvariantCulture));
    }
}
