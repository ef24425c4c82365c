// The stand-in's drawing file: JSON (Newtonsoft.Json) of the database's objects, written and read by the
// host's --open/--save/SAVE and by Database.SaveAs/ReadDwgFile. Each object is {"type": class name,
// "handle": hex, ...its [JsonProperty] members}; an entity without "owner" goes to model space, a table
// record to its table; object references are written as handles.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Geometry;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Newtonsoft.Json.Serialization;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public static class DrawingFile
    {
        [ThreadStatic] static Database current;

        static JsonSerializer Serializer() => JsonSerializer.Create(new JsonSerializerSettings
        {
            ContractResolver = new Resolver(),
            Converters = { new IdConverter(), new PointConverter(), new ColorConverter(), new Newtonsoft.Json.Converters.StringEnumConverter() },
            ObjectCreationHandling = ObjectCreationHandling.Replace,
            Formatting = Formatting.Indented,
        });

        /// <summary>
        /// AutoCAD's Database.SaveAs writes a binary DWG; here the file at path gets the indented
        /// JSON text, whatever its extension.
        /// </summary>
        public static void Save(Database db, string path) => File.WriteAllText(path, ToJson(db));

        public static string ToJson(Database db)
        {
            var ser = Serializer();
            var objects = new JArray();
            foreach (var o in db.AllObjects)
            {
                if (o is SymbolTable || o is PolylineVertex3d) continue;
                var j = JObject.FromObject(o, ser);
                var head = new JObject { ["type"] = o.GetType().Name, ["handle"] = o.Handle.ToString() };
                if (o.IsErased) head["erased"] = true;
                foreach (var p in j.Properties()) if (!(p.Name == "owner" && (p.Value.Type == JTokenType.Null || (string)p.Value == null))) head[p.Name] = p.Value;
                objects.Add(head);
            }
            var header = new JObject
            {
                ["Dimscale"] = db.Dimscale, ["Insunits"] = db.Insunits.ToString(), ["Clayer"] = db.Clayer.Handle.ToString(),
                ["Summary"] = JObject.FromObject(db.SummaryInfo, ser),
            };
            foreach (var kv in db.ExtraHeader) header[kv.Key] = kv.Value;
            return new JObject { ["header"] = header, ["objects"] = objects }.ToString(Formatting.Indented);
        }

        public static void LoadInto(Database db, string path) => FromJson(db, File.ReadAllText(path));

        public static void FromJson(Database db, string json)
        {
            var ser = Serializer();
            var root = JObject.Parse(json);
            current = db;
            db.BeginLoad();
            try
            {
                if (root["header"] is JObject h)
                {
                    if (h["Dimscale"] != null) db.Dimscale = (double)h["Dimscale"];
                    if (h["Insunits"] != null) db.Insunits = (UnitsValue)Enum.Parse(typeof(UnitsValue), (string)h["Insunits"]);
                    if (h["Summary"] is JObject s) db.SummaryInfo = s.ToObject<DatabaseSummaryInfo>(ser);
                    foreach (var p in h.Properties()) if (!new[] { "Dimscale", "Insunits", "Summary", "Clayer" }.Contains(p.Name)) db.ExtraHeader[p.Name] = p.Value;
                }
                var loaded = new List<DBObject>();
                foreach (JObject j in root["objects"] ?? new JArray())
                {
                    var typeName = (string)j["type"];
                    var type = TypeOf(typeName) ?? throw new InvalidDataException("unknown object type " + typeName);
                    long handle = j["handle"] != null ? Convert.ToInt64((string)j["handle"], 16) : 0;
                    DBObject obj = handle != 0 ? db.Find(handle) : null;
                    if (obj != null && obj.GetType() != type) throw new InvalidDataException("handle " + j["handle"] + " is a " + obj.GetType().Name);
                    if (obj == null && typeof(SymbolTableRecord).IsAssignableFrom(type) && j["Name"] != null)
                    {
                        var table = TableFor(db, type);
                        if (table != null && table.Has((string)j["Name"])) obj = (DBObject)table[(string)j["Name"]].GetObject(OpenMode.ForRead);
                    }
                    bool fresh = obj == null;
                    if (fresh) obj = (DBObject)Activator.CreateInstance(type, true);
                    var body = (JObject)j.DeepClone();
                    body.Remove("type"); body.Remove("handle"); body.Remove("erased");
                    using (var r = body.CreateReader()) ser.Populate(r, obj);
                    if (fresh)
                    {
                        var owner = obj.OwnerId;
                        db.AddObject(obj, owner, handle);
                        loaded.Add(obj);
                    }
                    if ((bool?)j["erased"] == true) obj.Erase();
                }
                foreach (var obj in loaded)
                {
                    if (obj is SymbolTableRecord rec)
                    {
                        var table = TableFor(db, obj.GetType());
                        if (table != null) { table.records.Add(rec.handle); obj.OwnerId = table.ObjectId; }
                    }
                    else if (obj is Entity e && !(obj is AttributeReference))
                    {
                        if (e.OwnerId.IsNull) e.OwnerId = db.CurrentSpaceId;
                        if (db.Find(e.OwnerId.Handle.Value) is BlockTableRecord btr) btr.Attach(e);
                    }
                }
                if (root["header"]?["Clayer"] != null) { var id = db.GetObjectId(false, Handle.Parse((string)root["header"]["Clayer"]), 0); if (!id.IsNull) db.Clayer = id; }
                foreach (var obj in db.AllObjects) obj.OnLoaded();
            }
            finally { db.EndLoad(); current = null; }
        }

        static SymbolTable TableFor(Database db, Type recordType) =>
            db.AllObjects.OfType<SymbolTable>().FirstOrDefault(t => t.RecordType.IsAssignableFrom(recordType) && t.RecordType != typeof(SymbolTableRecord));

        static Dictionary<string, Type> types;
        /// <summary>Object types by class name, from every loaded assembly (the Civil and Map stand-ins too).</summary>
        static Type TypeOf(string name)
        {
            if (types == null || !types.ContainsKey(name))
            {
                var t = new Dictionary<string, Type>();
                foreach (var a in AppDomain.CurrentDomain.GetAssemblies())
                {
                    Type[] all;
                    try { all = a.GetTypes(); } catch (ReflectionTypeLoadException ex) { all = ex.Types.Where(x => x != null).ToArray(); }
                    foreach (var x in all)
                        if (typeof(DBObject).IsAssignableFrom(x) && !x.IsAbstract) { t[x.FullName] = x; if (!t.ContainsKey(x.Name)) t[x.Name] = x; }
                }
                types = t;
            }
            return types.TryGetValue(name, out var r) ? r : null;
        }

        class Resolver : DefaultContractResolver
        {
            protected override List<MemberInfo> GetSerializableMembers(Type objectType)
            {
                var members = base.GetSerializableMembers(objectType);
                if (!typeof(DBObject).IsAssignableFrom(objectType)) return members;
                // Only members marked [JsonProperty], private ones of base classes included.
                var all = new List<MemberInfo>();
                for (var t = objectType; t != null && t != typeof(object); t = t.BaseType)
                    all.AddRange(t.GetMembers(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly)
                        .Where(m => (m is FieldInfo || m is PropertyInfo) && m.GetCustomAttribute<JsonPropertyAttribute>() != null));
                return all;
            }
            protected override JsonProperty CreateProperty(MemberInfo member, MemberSerialization ms)
            {
                var p = base.CreateProperty(member, ms);
                if (member.GetCustomAttribute<JsonPropertyAttribute>() != null) { p.Readable = true; p.Writable = true; }
                return p;
            }
        }

        class IdConverter : JsonConverter
        {
            public override bool CanConvert(Type t) => t == typeof(ObjectId);
            public override void WriteJson(JsonWriter w, object v, JsonSerializer s) { var id = (ObjectId)v; if (id.IsNull) w.WriteNull(); else w.WriteValue(id.Handle.ToString()); }
            public override object ReadJson(JsonReader r, Type t, object existing, JsonSerializer s)
            {
                if (r.TokenType == JsonToken.Null) return ObjectId.Null;
                var h = Convert.ToInt64((string)r.Value, 16);
                return current == null ? ObjectId.Null : new ObjectId(current, h);
            }
        }

        class PointConverter : JsonConverter
        {
            public override bool CanConvert(Type t) => t == typeof(Point3d) || t == typeof(Vector3d) || t == typeof(Point2d) || t == typeof(Vector2d) || t == typeof(Scale3d);
            public override void WriteJson(JsonWriter w, object v, JsonSerializer s)
            {
                double[] a;
                switch (v)
                {
                    case Point3d p: a = p.ToArray(); break;
                    case Vector3d p: a = p.ToArray(); break;
                    case Point2d p: a = p.ToArray(); break;
                    case Vector2d p: a = new[] { p.X, p.Y }; break;
                    case Scale3d p: a = new[] { p.X, p.Y, p.Z }; break;
                    default: a = new double[0]; break;
                }
                w.WriteStartArray(); foreach (var d in a) w.WriteValue(d); w.WriteEndArray();
            }
            public override object ReadJson(JsonReader r, Type t, object existing, JsonSerializer s)
            {
                var a = JArray.Load(r).Select(x => (double)x).ToArray();
                double z = a.Length > 2 ? a[2] : 0;
                if (t == typeof(Point3d)) return new Point3d(a[0], a[1], z);
                if (t == typeof(Vector3d)) return new Vector3d(a[0], a[1], z);
                if (t == typeof(Point2d)) return new Point2d(a[0], a[1]);
                if (t == typeof(Vector2d)) return new Vector2d(a[0], a[1]);
                return a.Length == 1 ? new Scale3d(a[0]) : new Scale3d(a[0], a[1], z);
            }
        }

        class ColorConverter : JsonConverter
        {
            public override bool CanConvert(Type t) => t == typeof(Color);
            public override void WriteJson(JsonWriter w, object v, JsonSerializer s) { var c = (Color)v; if (c.IsByColor) w.WriteValue(c.ToString()); else w.WriteValue((int)c.ColorIndex); }
            public override object ReadJson(JsonReader r, Type t, object existing, JsonSerializer s) => r.TokenType == JsonToken.Null ? null : Color.Parse(Convert.ToString(r.Value, System.Globalization.CultureInfo.InvariantCulture));
        }
    }

    public partial class Database
    {
        /// <summary>Header values other parts of the stand-in keep in the drawing file.</summary>
        public Dictionary<string, JToken> ExtraHeader { get; } = new Dictionary<string, JToken>();
    }
}
