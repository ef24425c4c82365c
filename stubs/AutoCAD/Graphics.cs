// Stand-in for Autodesk.AutoCAD.GraphicsInterface (AcMgd/AcDbMgd): drawables, overrules, and a recording
// WorldDraw that keeps every primitive drawn (the host prints it as the screen).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public abstract class Drawable : RXObject
    {
        public virtual ObjectId Id => ObjectId.Null;
        public virtual bool IsPersistent => false;
        /// <summary>Draws through the registered overrules, then the object's own graphics.</summary>
        public bool WorldDraw(WorldDraw wd) => Overrule.DrawThrough(this, wd, null);
        internal bool OwnWorldDraw(WorldDraw wd) => SubWorldDraw(wd);
        protected virtual bool SubWorldDraw(WorldDraw wd) => true;
    }
    /// <summary>
    /// This stub has only ArcSimple; AutoCAD's ArcType also has ArcSector and ArcChord.
    /// </summary>
    public enum ArcType { ArcSimple = 0 }

    public class DrawableTraits : RXObject
    {
        public short Color { get; set; }
        public ObjectId Layer { get; set; }
    }

    /// <summary>Traits of what is drawn next. LayerName is the stand-in's own, kept for printing.</summary>
    public class SubEntityTraits : DrawableTraits
    {
        public string LayerName { get; set; } = "0";
    }

    /// <summary>The font of a text style record (TextStyleTableRecord.Font); no code reads its parts.</summary>
    public class FontDescriptor { }

    /// <summary>Text style for drawing. Extents are worked out from the height, width factor and length.</summary>
    public class TextStyle : RXObject
    {
        public string FileName { get; set; } = "txt";
        public string BigFontFileName { get; set; } = "";
        public double TextSize { get; set; } = 1.0;
        public double XScale { get; set; } = 1.0;
        public double ObliquingAngle { get; set; }
        public string StyleName { get; set; } = "Standard";
        public void FromTextStyleTableRecord(ObjectId id)
        {
            var r = (TextStyleTableRecord)id.GetObject(OpenMode.ForRead);
            FileName = r.FileName; BigFontFileName = r.BigFontFileName; XScale = r.XScale; ObliquingAngle = r.ObliquingAngle; StyleName = r.Name;
            if (r.TextSize > 0) TextSize = r.TextSize;
        }
        /// <summary>Box of a text: each character is half the height wide times the width factor
        /// (double-byte characters twice that), from the base line to the cap height.</summary>
        public Extents2d ExtentsBox(string text, bool bPenups, bool bRaw, WorldDraw wd)
        {
            double w = 0;
            foreach (char ch in text ?? "") w += (ch > 0xFF ? 1.0 : 0.5) * TextSize * XScale;
            // The bPenups, bRaw and wd arguments are ignored, and the width is estimated from the
            // character count as the summary states; AutoCAD measures the glyphs of the style's
            // loaded font instead.
            return new Extents2d(0, 0, w, TextSize);
        }
    }

}

namespace Autodesk.AutoCAD.DatabaseServices
{
    public struct Extents2d
    {
        public Extents2d(double minX, double minY, double maxX, double maxY) { MinPoint = new Point2d(minX, minY); MaxPoint = new Point2d(maxX, maxY); }
        public Extents2d(Point2d min, Point2d max) { MinPoint = min; MaxPoint = max; }
        public Point2d MinPoint { get; }
        public Point2d MaxPoint { get; }
    }
}

namespace Autodesk.AutoCAD.GraphicsInterface
{

    public abstract class WorldDraw : RXObject
    {
        public abstract WorldGeometry Geometry { get; }
        public abstract SubEntityTraits SubEntityTraits { get; }
    }

    /// <summary>One thing drawn: kind, the traits in force, points in world coordinates, and text.</summary>
    public class Primitive
    {
        public string Kind;
        public string Layer;
        public short Color;
        public List<Point3d> Points = new List<Point3d>();
        public string Text;
        public double Height;
        public double Radius;
        public double Angle;
        public override string ToString()
        {
            var c = CultureInfo.InvariantCulture;
            string pts = string.Join(" ", Points.Select(p => "(" + p.X.ToString("0.###", c) + "," + p.Y.ToString("0.###", c) + "," + p.Z.ToString("0.###", c) + ")"));
            string s = Kind + " layer=" + Layer + " color=" + Color + " " + pts;
            if (Kind == "circle" || Kind == "arc") s += " r=" + Radius.ToString("0.###", c);
            if (Kind == "arc") s += " sweep=" + Angle.ToString("0.####", c);
            if (Text != null) s += " h=" + Height.ToString("0.###", c) + " \"" + Text + "\"";
            return s;
        }
    }

    public abstract class WorldGeometry : RXObject
    {
        public abstract bool WorldLine(Point3d start, Point3d end);
        public abstract bool Polyline(Point3dCollection points, Vector3d normal, IntPtr subEntityMarker);
        public bool Polyline(Point3dCollection points, Vector3d normal, long subEntityMarker) => Polyline(points, normal, IntPtr.Zero);
        public abstract bool Polyline(DatabaseServices.Polyline polyline, int fromIndex, int segments);
        public abstract bool Polygon(Point3dCollection points);
        public abstract bool Circle(Point3d center, double radius, Vector3d normal);
        public abstract bool CircularArc(Point3d center, double radius, Vector3d normal, Vector3d startVector, double sweepAngle, ArcType arcType);
        public abstract bool Text(Point3d position, Vector3d normal, Vector3d direction, double height, double width, double oblique, string message);
        public abstract bool Text(Point3d position, Vector3d normal, Vector3d direction, string message, bool raw, TextStyle textStyle);
        public abstract bool Draw(Drawable value);
        public abstract bool PushModelTransform(Matrix3d matrix);
        public abstract bool PushModelTransform(Vector3d normal);
        public abstract bool PopModelTransform();
    }

    /// <summary>The stand-in's WorldDraw: records every primitive in world coordinates.</summary>
    public class RecordingWorldDraw : WorldDraw
    {
        readonly RecordingGeometry geometry;
        readonly SubEntityTraits traits = new SubEntityTraits();
        public RecordingWorldDraw() { geometry = new RecordingGeometry(this); }
        public List<Primitive> Primitives { get; } = new List<Primitive>();
        public override WorldGeometry Geometry => geometry;
        public override SubEntityTraits SubEntityTraits => traits;

        class RecordingGeometry : WorldGeometry
        {
            readonly RecordingWorldDraw wd;
            readonly Stack<Matrix3d> transforms = new Stack<Matrix3d>();
            public RecordingGeometry(RecordingWorldDraw wd) { this.wd = wd; }
            Matrix3d M => transforms.Count == 0 ? Matrix3d.Identity : transforms.Peek();
            Primitive Add(string kind, params Point3d[] pts)
            {
                var p = new Primitive { Kind = kind, Layer = wd.traits.LayerName, Color = wd.traits.Color };
                if (!wd.traits.Layer.IsNull && wd.traits.Layer.IsValid) p.Layer = ((LayerTableRecord)wd.traits.Layer.GetObject(OpenMode.ForRead)).Name;
                p.Points.AddRange(pts.Select(x => x.TransformBy(M)));
                wd.Primitives.Add(p);
                return p;
            }
            public override bool WorldLine(Point3d s, Point3d e) { Add("line", s, e); return true; }
            public override bool Polyline(Point3dCollection pts, Vector3d normal, IntPtr marker) { Add("polyline", pts.Cast<Point3d>().ToArray()); return true; }
            public override bool Polyline(DatabaseServices.Polyline pl, int from, int segments)
            {
                var pts = new List<Point3d>();
                for (int i = from; i <= from + segments && i < pl.NumberOfVertices; i++) pts.Add(pl.GetPoint3dAt(i));
                Add("polyline", pts.ToArray()); return true;
            }
            public override bool Polygon(Point3dCollection pts) { Add("polygon", pts.Cast<Point3d>().ToArray()); return true; }
            public override bool Circle(Point3d c, double r, Vector3d n) { var p = Add("circle", c); p.Radius = r * ScaleOf(); return true; }
            public override bool CircularArc(Point3d c, double r, Vector3d n, Vector3d start, double sweep, ArcType t)
            {
                var s = c + start.GetNormal() * r; var e = c + start.GetNormal().RotateBy(sweep, n) * r;
                var p = Add("arc", c, s, e); p.Radius = r * ScaleOf(); p.Angle = sweep; return true;
            }
            double ScaleOf() => Vector3d.XAxis.TransformBy(M).Length;
            public override bool Text(Point3d pos, Vector3d n, Vector3d dir, double h, double w, double ob, string msg)
            {
                var p = Add("text", pos, pos + dir.GetNormal()); p.Text = msg; p.Height = h * ScaleOf(); return true;
            }
            public override bool Text(Point3d pos, Vector3d n, Vector3d dir, string msg, bool raw, TextStyle style) => Text(pos, n, dir, style?.TextSize ?? 1, style?.XScale ?? 1, 0, msg);
            public override bool Draw(Drawable d)
            {
                var saved = new SubEntityTraits { Color = wd.traits.Color, Layer = wd.traits.Layer, LayerName = wd.traits.LayerName };
                d.WorldDraw(wd);
                wd.traits.Color = saved.Color; wd.traits.Layer = saved.Layer; wd.traits.LayerName = saved.LayerName;
                return true;
            }
            public override bool PushModelTransform(Matrix3d m) { transforms.Push(M * m); return true; }
            public override bool PushModelTransform(Vector3d normal) => PushModelTransform(Matrix3d.PlaneToWorld(normal));
            public override bool PopModelTransform() { if (transforms.Count > 0) transforms.Pop(); return true; }
        }
    }
}

namespace Autodesk.AutoCAD.Runtime
{
    using Autodesk.AutoCAD.GraphicsInterface;

    /// <summary>Overrules registered by RX class; the host's REGEN draws through them.</summary>
    public abstract class Overrule : RXObject
    {
        internal static readonly List<Tuple<RXClass, Overrule>> registered = new List<Tuple<RXClass, Overrule>>();
        public static bool Overruling { get; set; }
        public static void AddOverrule(RXClass targetClass, Overrule overrule, bool addAtHead)
        {
            lock (registered)
            {
                var t = Tuple.Create(targetClass, overrule);
                if (addAtHead) registered.Insert(0, t); else registered.Add(t);
            }
        }
        public static void RemoveOverrule(RXClass targetClass, Overrule overrule)
        {
            lock (registered) registered.RemoveAll(t => t.Item1 == targetClass && t.Item2 == overrule);
        }
        public virtual bool IsApplicable(RXObject overruledSubject) => true;

        /// <summary>Calls the next applicable drawable overrule after <paramref name="after"/>, else the object's own drawing.</summary>
        internal static bool DrawThrough(Drawable d, WorldDraw wd, Overrule after)
        {
            if (Overruling)
            {
                List<Tuple<RXClass, Overrule>> list;
                lock (registered) list = registered.ToList();
                int start = after == null ? 0 : list.FindIndex(t => t.Item2 == after) + 1;
                for (int i = start; i < list.Count; i++)
                {
                    if (!(list[i].Item2 is DrawableOverrule o) || !d.GetRXClass().IsDerivedFrom(list[i].Item1) || !o.IsApplicable(d)) continue;
                    using (new Scope(o)) return o.WorldDraw(d, wd);
                }
            }
            return d.OwnWorldDraw(wd);
        }
        sealed class Scope : IDisposable
        {
            [ThreadStatic] internal static Stack<Overrule> current;
            public Scope(Overrule o) { (current ?? (current = new Stack<Overrule>())).Push(o); }
            public void Dispose() => current.Pop();
        }
        internal static Overrule Current => Scope.current != null && Scope.current.Count > 0 ? Scope.current.Peek() : null;
    }
}

namespace Autodesk.AutoCAD.GraphicsInterface
{
    using Autodesk.AutoCAD.Runtime;

    public class DrawableOverrule : Overrule
    {
        public virtual bool WorldDraw(Drawable drawable, WorldDraw wd) => DrawThrough(drawable, wd, this);
    }
}
