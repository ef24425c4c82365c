// Stand-in for Autodesk.AutoCAD.EditorInput (AcMgd): the Editor writes to the command line and answers each
// prompt with the next input line (a point "x,y[,z]", a number, a string or keyword, an entity handle,
// a selection as ALL or handles; an empty line is Enter, *CANCEL* is Esc).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.EditorInput
{
    public enum PromptStatus { None = 5000, Modeless = 5027, NotImplemented = -5000, Other = 5028, Keyword = -5005, Cancel = -5002, Error = -5001, OK = 5100 }

    public class PromptResult
    {
        internal PromptResult(PromptStatus s, string text) { Status = s; StringResult = text; }
        public PromptStatus Status { get; }
        public string StringResult { get; }
        public override string ToString() => Status + " " + StringResult;
    }
    public class PromptPointResult : PromptResult { internal PromptPointResult(PromptStatus s, string t, Point3d v) : base(s, t) { Value = v; } public Point3d Value { get; } }
    public class PromptDoubleResult : PromptResult { internal PromptDoubleResult(PromptStatus s, string t, double v) : base(s, t) { Value = v; } public double Value { get; } }
    public class PromptIntegerResult : PromptResult { internal PromptIntegerResult(PromptStatus s, string t, int v) : base(s, t) { Value = v; } public int Value { get; } }
    public class PromptEntityResult : PromptResult { internal PromptEntityResult(PromptStatus s, string t, ObjectId id, Point3d p) : base(s, t) { ObjectId = id; PickedPoint = p; } public ObjectId ObjectId { get; } public Point3d PickedPoint { get; } }
    public class PromptFileNameResult : PromptResult { internal PromptFileNameResult(PromptStatus s, string t) : base(s, t) { } }
    public class PromptSelectionResult : PromptResult { internal PromptSelectionResult(PromptStatus s, SelectionSet v) : base(s, null) { Value = v; } public SelectionSet Value { get; } }

    public class Keyword { public Keyword(string global, string local) { GlobalName = global; LocalName = local; DisplayName = local; } public string GlobalName { get; } public string LocalName { get; } public string DisplayName { get; set; } public bool Visible { get; set; } = true; public bool Enabled { get; set; } = true; }
    public class KeywordCollection : IEnumerable
    {
        readonly List<Keyword> list = new List<Keyword>();
        public void Add(string globalAndLocal) => Add(globalAndLocal, globalAndLocal);
        public void Add(string global, string local) => list.Add(new Keyword(global, local));
        public void Add(string global, string local, string display) => list.Add(new Keyword(global, local) { DisplayName = display });
        public void Add(string global, string local, string display, bool visible, bool enabled) => list.Add(new Keyword(global, local) { DisplayName = display, Visible = visible, Enabled = enabled });
        public void Clear() => list.Clear();
        public int Count => list.Count;
        public Keyword this[int i] => list[i];
        public string Default { get; set; }
        /// <summary>
        /// Every keyword is listed, whether Visible or not, and the showNoDefault argument is
        /// ignored; AutoCAD leaves hidden keywords out of the prompt.
        /// </summary>
        public string GetDisplayString(bool showNoDefault) => list.Count == 0 ? "" : " [" + string.Join("/", list.Select(k => k.DisplayName)) + "]";
        /// <summary>The keyword an answer names: a whole name or its start, case ignored.</summary>
        internal Keyword Match(string s) => list.FirstOrDefault(k => string.Equals(k.LocalName, s, StringComparison.OrdinalIgnoreCase) || string.Equals(k.GlobalName, s, StringComparison.OrdinalIgnoreCase))
            ?? list.FirstOrDefault(k => s.Length > 0 && (k.LocalName.StartsWith(s, StringComparison.OrdinalIgnoreCase) || k.GlobalName.StartsWith(s, StringComparison.OrdinalIgnoreCase)));
        public IEnumerator GetEnumerator() => list.GetEnumerator();
    }

    public abstract class PromptOptions
    {
        protected PromptOptions(string message) { Message = message; }
        public string Message { get; set; }
        public KeywordCollection Keywords { get; } = new KeywordCollection();
        public bool AppendKeywordsToMessage { get; set; } = true;
        public bool IsReadOnly => false;
        public void SetMessageAndKeywords(string messageAndKeywords, string globalKeywords)
        {
            Message = messageAndKeywords;
            foreach (var k in globalKeywords.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)) Keywords.Add(k);
        }
        internal string Text => Message + (AppendKeywordsToMessage && !Message.Contains("[") ? Keywords.GetDisplayString(true) : "");
    }
    public class PromptEditorOptions : PromptOptions { protected PromptEditorOptions(string m) : base(m) { } }
    public class PromptCornerOptions : PromptPointOptions { public PromptCornerOptions(string m, Point3d basePoint) : base(m) { BasePoint = basePoint; UseBasePoint = true; } }
    public class PromptPointOptions : PromptOptions
    {
        public PromptPointOptions(string m) : base(m) { }
        public PromptPointOptions(string m, string globalKeywords) : base(m) { SetMessageAndKeywords(m, globalKeywords); }
        public bool AllowNone { get; set; }
        public bool AllowArbitraryInput { get; set; }
        public Point3d BasePoint { get; set; }
        public bool UseBasePoint { get; set; }
        public bool UseDashedLine { get; set; }
    }
    public class PromptNumericalOptions : PromptOptions
    {
        protected PromptNumericalOptions(string m) : base(m) { }
        public bool AllowNone { get; set; }
        public bool AllowZero { get; set; } = true;
        public bool AllowNegative { get; set; } = true;
        public bool AllowArbitraryInput { get; set; }
        public bool UseDefaultValue { get; set; }
    }
    public class PromptDoubleOptions : PromptNumericalOptions { public PromptDoubleOptions(string m) : base(m) { } public double DefaultValue { get; set; } }
    public class PromptDistanceOptions : PromptDoubleOptions { public PromptDistanceOptions(string m) : base(m) { } public Point3d BasePoint { get; set; } public bool UseBasePoint { get; set; } public bool Only2d { get; set; } public bool UseDashedLine { get; set; } }
    public class PromptAngleOptions : PromptDoubleOptions { public PromptAngleOptions(string m) : base(m) { } public Point3d BasePoint { get; set; } public bool UseBasePoint { get; set; } }
    public class PromptIntegerOptions : PromptNumericalOptions
    {
        public PromptIntegerOptions(string m) : base(m) { }
        public int DefaultValue { get; set; }
        public int LowerLimit { get; set; } = int.MinValue;
        public int UpperLimit { get; set; } = int.MaxValue;
    }
    public class PromptSaveFileOptions : PromptOptions
    {
        public PromptSaveFileOptions(string m) : base(m) { }
        public string Filter { get; set; } = "";
        public string InitialDirectory { get; set; } = "";
    }
    public class PromptStringOptions : PromptOptions
    {
        public PromptStringOptions(string m) : base(m) { }
        public bool AllowSpaces { get; set; }
        public string DefaultValue { get; set; } = "";
        public bool UseDefaultValue { get; set; }
    }
    public class PromptKeywordOptions : PromptOptions
    {
        public PromptKeywordOptions(string m) : base(m) { }
        public PromptKeywordOptions(string m, string globalKeywords) : base(m) { SetMessageAndKeywords(m, globalKeywords); }
        public bool AllowNone { get; set; }
        public bool AllowArbitraryInput { get; set; }
    }
    public class PromptEntityOptions : PromptOptions
    {
        public PromptEntityOptions(string m) : base(m) { }
        public PromptEntityOptions(string m, string globalKeywords) : base(m) { SetMessageAndKeywords(m, globalKeywords); }
        internal readonly List<Tuple<Type, bool>> allowed = new List<Tuple<Type, bool>>();
        internal string reject = "";
        public bool AllowNone { get; set; }
        public void SetRejectMessage(string message) => reject = message;
        public void AddAllowedClass(Type type, bool exactMatch) => allowed.Add(Tuple.Create(type, exactMatch));
    }
    public class PromptNestedEntityOptions : PromptEntityOptions { public PromptNestedEntityOptions(string m) : base(m) { } }
    public class PromptSelectionOptions
    {
        public string MessageForAdding { get; set; } = "Select objects: ";
        public bool SingleOnly { get; set; }
        public KeywordCollection Keywords { get; } = new KeywordCollection();
    }
    public class SelectionTextInputEventArgs : EventArgs { public string Input { get; set; } }
    public delegate void SelectionTextInputEventHandler(object sender, SelectionTextInputEventArgs e);

    public class SelectionFilter
    {
        public SelectionFilter(TypedValue[] values) { Values = values; }
        public TypedValue[] Values { get; }
        public TypedValue[] GetFilter() => Values;
        /// <summary>Tests an entity: type names (0), layer names (8), colour (62) and other codes, with
        /// wildcards, comma lists and the &lt;or/&lt;and/&lt;not operators.</summary>
        internal bool Accepts(Entity e)
        {
            int i = 0;
            return Group(e, "and", ref i, Values.Length);
        }
        bool Group(Entity e, string op, ref int i, int end)
        {
            var results = new List<bool>();
            while (i < end)
            {
                var v = Values[i++];
                if (v.TypeCode == -4)
                {
                    var s = ((string)v.Value).Trim().ToLowerInvariant();
                    if (s.StartsWith("<")) { results.Add(Group(e, s.Substring(1), ref i, end)); continue; }
                    if (s.EndsWith(">")) break;
                    continue;
                }
                results.Add(Test(e, v));
            }
            switch (op)
            {
                case "or": return results.Any(b => b);
                case "not": return !results.All(b => b);
                case "xor": return results.Count(b => b) == 1;
                default: return results.All(b => b);
            }
        }
        static bool Test(Entity e, TypedValue v)
        {
            // Only codes 0, 8, 62, 2 and 1 are tested here. Code 410 (layout name) and every other
            // code always pass in this stub, whereas AutoCAD filters on them too.
            switch (v.TypeCode)
            {
                case 0: return Wild((string)v.Value, e.GetRXClass().DxfName) || Wild((string)v.Value, e.GetType().Name);
                case 8: return Wild((string)v.Value, e.Layer);
                case 62: return e.Color.ColorIndex == Convert.ToInt32(v.Value);
                case 2: return e is BlockReference b && Wild((string)v.Value, b.Name);
                case 1: return e is DBText t ? Wild((string)v.Value, t.TextString) : e is MText m && Wild((string)v.Value, m.Contents);
                case 410: return true;
                default: return true;
            }
        }
        /// <summary>
        /// Only comma lists and the *, ?, # and @ wildcards are handled; any other character
        /// matches literally. AutoCAD's wildcard set also has ~ negation, bracket sets, the
        /// backquote escape and others.
        /// </summary>
        internal static bool Wild(string pattern, string value)
        {
            foreach (var p in pattern.Split(','))
            {
                var rx = "^" + Regex.Escape(p.Trim()).Replace("\\*", ".*").Replace("\\?", ".").Replace("\\#", "[0-9]").Replace("@", "[A-Za-z]") + "$";
                if (Regex.IsMatch(value ?? "", rx, RegexOptions.IgnoreCase)) return true;
            }
            return false;
        }
    }

    public partial class SelectedObject
    {
        internal SelectedObject(ObjectId id) { ObjectId = id; }
        public ObjectId ObjectId { get; }
        /// <summary>
        /// This is always PickPoint in this stub; AutoCAD reports how each object was actually
        /// selected, such as Window, Crossing or Fence.
        /// </summary>
        public SelectionMethod SelectionMethod => SelectionMethod.PickPoint;
    }
    public enum SelectionMethod { NonGraphical = 0, PickPoint = 1, Window = 2, Crossing = 3, Fence = 4, Unavailable = -1 }

    public class SelectionSet : IEnumerable
    {
        readonly List<ObjectId> ids;
        internal SelectionSet(IEnumerable<ObjectId> ids) { this.ids = ids.ToList(); }
        public int Count => ids.Count;
        public SelectedObject this[int i] => new SelectedObject(ids[i]);
        public ObjectId[] GetObjectIds() => ids.ToArray();
        public IEnumerator GetEnumerator() => ids.Select(i => new SelectedObject(i)).ToList().GetEnumerator();
    }

    public class Editor
    {
        readonly Document doc;
        internal Editor(Document d) { doc = d; }
        public Document Document => doc;
        ViewTableRecord view = new ViewTableRecord { CenterPoint = new Point2d(0, 0), Height = 100, Width = 150 };
        public ViewTableRecord GetCurrentView() => new ViewTableRecord { CenterPoint = view.CenterPoint, Height = view.Height, Width = view.Width, ViewDirection = view.ViewDirection, Target = view.Target, ViewTwist = view.ViewTwist };
        public void SetCurrentView(ViewTableRecord v) => view = v;
        public void WriteMessage(string message) => HostHooks.Write(message);
        public void WriteMessage(string format, params object[] args) => HostHooks.Write(args == null || args.Length == 0 ? format : string.Format(format, args));
        public void Regen() => HostHooks.RunNow(doc, new[] { "REGEN" });
        /// <summary>
        /// The empty body does nothing here, whereas AutoCAD's UpdateScreen refreshes the display.
        /// </summary>
        public void UpdateScreen() { }
        public void Command(params object[] args) => HostHooks.RunNow(doc, args.Select(Arg).ToArray());
        public void SetImpliedSelection(ObjectId[] ids) => implied = ids?.ToList() ?? new List<ObjectId>();
        public void SetImpliedSelection(SelectionSet s) => implied = s?.GetObjectIds().ToList() ?? new List<ObjectId>();
        List<ObjectId> implied = new List<ObjectId>();
        public PromptSelectionResult SelectImplied() => implied.Count == 0 ? new PromptSelectionResult(PromptStatus.Error, null) : new PromptSelectionResult(PromptStatus.OK, new SelectionSet(implied));
        static string Arg(object a)
        {
            switch (a)
            {
                case Point3d p: return Str(p.X) + "," + Str(p.Y) + "," + Str(p.Z);
                case Point2d p: return Str(p.X) + "," + Str(p.Y);
                case double d: return Str(d);
                case ObjectId id: return id.Handle.ToString();
                case null: return "";
                default: return a.ToString();
            }
        }
        static string Str(double d) => d.ToString("R", CultureInfo.InvariantCulture);

        /// <summary>Prints the prompt, reads the answer and echoes it. Null means the input ended (taken as Esc).</summary>
        string Ask(string prompt)
        {
            HostHooks.Write(prompt);
            var s = HostHooks.ReadLine();
            HostHooks.Write((s ?? "*CANCEL*") + Environment.NewLine);
            return s;
        }
        static bool Cancelled(string s) => s == null || s.Trim().Equals("*CANCEL*", StringComparison.OrdinalIgnoreCase);
        static bool TryPoint(string s, out Point3d p)
        {
            p = Point3d.Origin;
            var parts = s.Split(',');
            if (parts.Length < 2 || parts.Length > 3) return false;
            var v = new double[3];
            for (int i = 0; i < parts.Length; i++) if (!double.TryParse(parts[i].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out v[i])) return false;
            p = new Point3d(v[0], v[1], v[2]);
            return true;
        }

        public PromptPointResult GetPoint(string message) => GetPoint(new PromptPointOptions(message));
        public PromptPointResult GetPoint(PromptPointOptions o)
        {
            while (true)
            {
                var s = Ask(o.Text);
                if (Cancelled(s)) return new PromptPointResult(PromptStatus.Cancel, null, Point3d.Origin);
                s = s.Trim();
                if (s.Length == 0) return new PromptPointResult(PromptStatus.None, "", Point3d.Origin);
                // TryPoint reads only absolute "x,y" or "x,y,z". Relative "@" and polar entries,
                // which AutoCAD's point prompt accepts, are not parsed as points and fall through
                // to keyword matching. BasePoint, UseBasePoint and UseDashedLine are not used.
                if (TryPoint(s, out var p)) return new PromptPointResult(PromptStatus.OK, null, p);
                var k = o.Keywords.Match(s);
                if (k != null) return new PromptPointResult(PromptStatus.Keyword, k.GlobalName, Point3d.Origin);
                if (o.AllowArbitraryInput) return new PromptPointResult(PromptStatus.Keyword, s, Point3d.Origin);
                HostHooks.Write("Point or option keyword required." + Environment.NewLine);
            }
        }
        public PromptPointResult GetCorner(PromptCornerOptions o) => GetPoint(o);
        public PromptPointResult GetCorner(string m, Point3d basePoint) => GetPoint(new PromptCornerOptions(m, basePoint));

        PromptDoubleResult GetNumber(PromptDoubleOptions o, Func<double, bool> ok)
        {
            while (true)
            {
                var s = Ask(o.Text + (o.UseDefaultValue ? " <" + o.DefaultValue.ToString(CultureInfo.InvariantCulture) + ">: " : ""));
                if (Cancelled(s)) return new PromptDoubleResult(PromptStatus.Cancel, null, 0);
                s = s.Trim();
                if (s.Length == 0) return o.UseDefaultValue ? new PromptDoubleResult(PromptStatus.OK, null, o.DefaultValue) : new PromptDoubleResult(PromptStatus.None, "", 0);
                if (double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out var d))
                {
                    if ((!o.AllowZero && d == 0) || (!o.AllowNegative && d < 0) || !ok(d)) { HostHooks.Write("Value out of range." + Environment.NewLine); continue; }
                    return new PromptDoubleResult(PromptStatus.OK, null, d);
                }
                var k = o.Keywords.Match(s);
                if (k != null) return new PromptDoubleResult(PromptStatus.Keyword, k.GlobalName, 0);
                HostHooks.Write("Requires numeric value." + Environment.NewLine);
            }
        }
        public PromptDoubleResult GetDouble(string message) => GetDouble(new PromptDoubleOptions(message));
        public PromptDoubleResult GetDouble(PromptDoubleOptions o) => GetNumber(o, d => true);
        public PromptDoubleResult GetDistance(string message) => GetDouble(new PromptDistanceOptions(message));
        /// <summary>
        /// Only a typed number is read. The base point, Only2d and dashed-line settings are
        /// ignored, whereas AutoCAD also lets the user give the distance by picking points.
        /// </summary>
        public PromptDoubleResult GetDistance(PromptDistanceOptions o) => GetNumber(o, d => true);
        public PromptIntegerResult GetInteger(string message) => GetInteger(new PromptIntegerOptions(message));
        public PromptIntegerResult GetInteger(PromptIntegerOptions o)
        {
            while (true)
            {
                var s = Ask(o.Text + (o.UseDefaultValue ? " <" + o.DefaultValue + ">: " : ""));
                if (Cancelled(s)) return new PromptIntegerResult(PromptStatus.Cancel, null, 0);
                s = s.Trim();
                if (s.Length == 0) return o.UseDefaultValue ? new PromptIntegerResult(PromptStatus.OK, null, o.DefaultValue) : new PromptIntegerResult(PromptStatus.None, "", 0);
                if (int.TryParse(s, out var i))
                {
                    if (i < o.LowerLimit || i > o.UpperLimit || (!o.AllowZero && i == 0) || (!o.AllowNegative && i < 0)) { HostHooks.Write("Value out of range." + Environment.NewLine); continue; }
                    return new PromptIntegerResult(PromptStatus.OK, null, i);
                }
                var k = o.Keywords.Match(s);
                if (k != null) return new PromptIntegerResult(PromptStatus.Keyword, k.GlobalName, 0);
                HostHooks.Write("Requires an integer value." + Environment.NewLine);
            }
        }
        /// <summary>The file name typed at the prompt (FILEDIA off).</summary>
        public PromptFileNameResult GetFileNameForSave(PromptSaveFileOptions o)
        {
            var s = Ask(o.Text + ": ");
            if (Cancelled(s) || s.Trim().Length == 0) return new PromptFileNameResult(PromptStatus.Cancel, null);
            return new PromptFileNameResult(PromptStatus.OK, s.Trim());
        }
        public PromptResult GetString(string message) => GetString(new PromptStringOptions(message));
        public PromptResult GetString(PromptStringOptions o)
        {
            var s = Ask(o.Text);
            if (Cancelled(s)) return new PromptResult(PromptStatus.Cancel, null);
            if (s.Length == 0 && o.UseDefaultValue) s = o.DefaultValue;
            return new PromptResult(PromptStatus.OK, o.AllowSpaces ? s : s.Split(' ')[0]);
        }
        public PromptResult GetKeywords(string message, params string[] globalKeywords) { var o = new PromptKeywordOptions(message); foreach (var k in globalKeywords) o.Keywords.Add(k); return GetKeywords(o); }
        public PromptResult GetKeywords(PromptKeywordOptions o)
        {
            while (true)
            {
                var s = Ask(o.Text);
                if (Cancelled(s)) return new PromptResult(PromptStatus.Cancel, null);
                s = s.Trim();
                if (s.Length == 0)
                {
                    if (o.Keywords.Default != null) return new PromptResult(PromptStatus.OK, o.Keywords.Default);
                    if (o.AllowNone) return new PromptResult(PromptStatus.None, "");
                    continue;
                }
                var k = o.Keywords.Match(s);
                if (k != null) return new PromptResult(PromptStatus.OK, k.GlobalName);
                if (o.AllowArbitraryInput) return new PromptResult(PromptStatus.OK, s);
                HostHooks.Write("Invalid option keyword." + Environment.NewLine);
            }
        }

        /// <summary>An entity by its handle, optionally followed by the picked point: "1A5" or "1A5 x,y".</summary>
        public PromptEntityResult GetEntity(string message) => GetEntity(new PromptEntityOptions(message));
        public PromptEntityResult GetEntity(PromptEntityOptions o)
        {
            while (true)
            {
                var s = Ask(o.Text);
                if (Cancelled(s)) return new PromptEntityResult(PromptStatus.Cancel, null, ObjectId.Null, Point3d.Origin);
                s = s.Trim();
                if (s.Length == 0) return new PromptEntityResult(o.AllowNone ? PromptStatus.None : PromptStatus.Error, "", ObjectId.Null, Point3d.Origin);
                var k = o.Keywords.Match(s);
                var parts = s.Split(new[] { ' ' }, 2, StringSplitOptions.RemoveEmptyEntries);
                var id = FindHandle(parts[0]);
                if (id.IsNull)
                {
                    if (k != null) return new PromptEntityResult(PromptStatus.Keyword, k.GlobalName, ObjectId.Null, Point3d.Origin);
                    HostHooks.Write("*Invalid selection*" + Environment.NewLine);
                    continue;
                }
                var ent = (Entity)id.GetObject(OpenMode.ForRead);
                if (o.allowed.Count > 0 && !o.allowed.Any(t => t.Item2 ? ent.GetType() == t.Item1 : t.Item1.IsInstanceOfType(ent)))
                {
                    HostHooks.Write(o.reject + Environment.NewLine);
                    continue;
                }
                Point3d picked;
                if (parts.Length < 2 || !TryPoint(parts[1], out picked)) picked = ent.Bounds?.MinPoint ?? Point3d.Origin;
                return new PromptEntityResult(PromptStatus.OK, null, id, picked);
            }
        }

        ObjectId FindHandle(string h)
        {
            try { var id = doc.Database.GetObjectId(false, Handle.Parse(h), 0); return id.IsValid && !id.IsErased && id.GetObject(OpenMode.ForRead) is Entity ? id : ObjectId.Null; }
            catch (FormatException) { return ObjectId.Null; }
        }
        IEnumerable<ObjectId> SpaceEntities(SelectionFilter filter)
        {
            var ms = (BlockTableRecord)doc.Database.CurrentSpaceId.GetObject(OpenMode.ForRead);
            foreach (ObjectId id in ms)
            {
                var e = (Entity)id.GetObject(OpenMode.ForRead);
                if (filter == null || filter.Accepts(e)) yield return id;
            }
        }
        public PromptSelectionResult SelectAll() => SelectAll(null);
        public PromptSelectionResult SelectAll(SelectionFilter filter)
        {
            var ids = SpaceEntities(filter).ToList();
            return ids.Count == 0 ? new PromptSelectionResult(PromptStatus.Error, null) : new PromptSelectionResult(PromptStatus.OK, new SelectionSet(ids));
        }
        public PromptSelectionResult GetSelection() => GetSelection(new PromptSelectionOptions(), null);
        public PromptSelectionResult GetSelection(SelectionFilter filter) => GetSelection(new PromptSelectionOptions(), filter);
        public PromptSelectionResult GetSelection(PromptSelectionOptions o) => GetSelection(o, null);
        /// <summary>One line: ALL, or handles separated by spaces or commas.</summary>
        public PromptSelectionResult GetSelection(PromptSelectionOptions o, SelectionFilter filter)
        {
            var s = Ask(o.MessageForAdding);
            if (Cancelled(s)) return new PromptSelectionResult(PromptStatus.Cancel, null);
            s = s.Trim();
            if (s.Length == 0) return new PromptSelectionResult(PromptStatus.Error, null);
            List<ObjectId> ids;
            if (s.Equals("ALL", StringComparison.OrdinalIgnoreCase)) ids = SpaceEntities(filter).ToList();
            else ids = s.Split(new[] { ' ', ',' }, StringSplitOptions.RemoveEmptyEntries).Select(FindHandle).Where(id => !id.IsNull && (filter == null || filter.Accepts((Entity)id.GetObject(OpenMode.ForRead)))).ToList();
            if (o.SingleOnly && ids.Count > 1) ids = ids.Take(1).ToList();
            HostHooks.Write(ids.Count + " found" + Environment.NewLine);
            return ids.Count == 0 ? new PromptSelectionResult(PromptStatus.Error, null) : new PromptSelectionResult(PromptStatus.OK, new SelectionSet(ids));
        }
        PromptSelectionResult SelectInside(Point3d p1, Point3d p2, SelectionFilter filter, bool crossing)
        {
            double x0 = Math.Min(p1.X, p2.X), x1 = Math.Max(p1.X, p2.X), y0 = Math.Min(p1.Y, p2.Y), y1 = Math.Max(p1.Y, p2.Y);
            var ids = SpaceEntities(filter).Where(id =>
            {
                var b = ((Entity)id.GetObject(OpenMode.ForRead)).Bounds; if (b == null) return false;
                var e = b.Value;
                return crossing ? !(e.MaxPoint.X < x0 || e.MinPoint.X > x1 || e.MaxPoint.Y < y0 || e.MinPoint.Y > y1)
                                : e.MinPoint.X >= x0 && e.MaxPoint.X <= x1 && e.MinPoint.Y >= y0 && e.MaxPoint.Y <= y1;
            }).ToList();
            return ids.Count == 0 ? new PromptSelectionResult(PromptStatus.Error, null) : new PromptSelectionResult(PromptStatus.OK, new SelectionSet(ids));
        }
    }
    public class PromptNestedEntityResult : PromptEntityResult { internal PromptNestedEntityResult(PromptStatus s, string t, ObjectId id, Point3d p) : base(s, t, id, p) { } }
}
