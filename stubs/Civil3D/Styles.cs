// Stand-in for Autodesk.Civil.ApplicationServices (CivilApplication, CivilDocument) and the style
// collections of Autodesk.Civil.DatabaseServices.Styles: a style is an object of the drawing, found by name.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices.Styles;
using Newtonsoft.Json;

namespace Autodesk.Civil.ApplicationServices
{
    public static class CivilApplication
    {
        public static CivilDocument ActiveDocument => CivilDocument.GetCivilDocument(Application.DocumentManager.MdiActiveDocument.Database);
    }

    public partial class CivilDocument
    {
        static readonly System.Runtime.CompilerServices.ConditionalWeakTable<Database, CivilDocument> docs = new System.Runtime.CompilerServices.ConditionalWeakTable<Database, CivilDocument>();
        CivilDocument(Database db) { Database = db; Styles = new StylesRoot(db); }
        public static CivilDocument GetCivilDocument(Database db) => docs.GetValue(db, d => new CivilDocument(d));
        public Database Database { get; }
        public StylesRoot Styles { get; }
    }
}

namespace Autodesk.Civil.DatabaseServices.Styles
{
    /// <summary>A named style object of the drawing.</summary>
    public abstract class StyleBase : DBObject
    {
        [JsonProperty(Order = -7)] public string Name { get; set; } = "";
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string Description { get; set; }
        public override string Describe() => "\"" + Name + "\"";
    }
    public class PointStyle : StyleBase { }
    public class LabelStyle : StyleBase { }

    /// <summary>The styles of one kind in a drawing: every object of that type, in handle order.</summary>
    public class StyleCollectionBase<T> : IEnumerable where T : StyleBase, new()
    {
        protected readonly Database db;
        public StyleCollectionBase(Database db) { this.db = db; }
        IEnumerable<T> Live => db.AllObjects.OfType<T>().Where(s => !s.IsErased);
        public int Count => Live.Count();
        public bool Contains(string name) => Live.Any(s => s.Name == name);
        public bool Contains(ObjectId id) => Live.Any(s => s.ObjectId == id);
        public ObjectId this[int i] => Live.ElementAt(i).ObjectId;
        public ObjectId this[string name] => Live.FirstOrDefault(s => s.Name == name)?.ObjectId ?? throw new ArgumentException("style not found: " + name);
        public ObjectId Add(string name)
        {
            if (Contains(name)) throw new ArgumentException("duplicate style name: " + name);
            return db.AddObject(new T { Name = name }, db.NamedObjectsDictionaryId);
        }
        public void Remove(string name) => Live.FirstOrDefault(s => s.Name == name)?.Erase();
        public IEnumerator GetEnumerator() => Live.Select(s => s.ObjectId).ToList().GetEnumerator();
    }
    public class PointStyleCollection : StyleCollectionBase<PointStyle> { public PointStyleCollection(Database db) : base(db) { } }
    public class LabelStyleCollection : StyleCollectionBase<LabelStyle> { public LabelStyleCollection(Database db) : base(db) { } }

    public partial class StylesRoot
    {
        readonly Database db;
        public StylesRoot(Database db) { this.db = db; LabelStyles = new LabelStylesRoot(db); }
        public PointStyleCollection PointStyles => new PointStyleCollection(db);
        public LabelStylesRoot LabelStyles { get; }
    }
    public partial class LabelStylesRoot
    {
        readonly Database db;
        public LabelStylesRoot(Database db) { this.db = db; }
        /// <summary>
        /// Every label style object of the drawing counts in this collection, whereas Civil 3D's
        /// general curve label style collection holds only label styles of that kind; a style added
        /// here also shows in any other LabelStyleCollection made over the same drawing.
        /// </summary>
        public LabelStyleCollection GeneralCurveLabelStyles => new LabelStyleCollection(db);
    }
}
