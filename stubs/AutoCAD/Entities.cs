// Stand-in for the entities of Autodesk.AutoCAD.DatabaseServices (AcDbMgd): each keeps its geometry, computes
// extents, transforms and curve parameters with real math, and draws itself into a WorldDraw.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Runtime;
using Newtonsoft.Json;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public struct Extents3d
    {
        public Extents3d(Point3d min, Point3d max) { MinPoint = min; MaxPoint = max; }
        public Point3d MinPoint { get; private set; }
        public Point3d MaxPoint { get; private set; }
        public void AddPoint(Point3d p)
        {
            if (MinPoint == MaxPoint && MinPoint == Point3d.Origin && !set) { MinPoint = MaxPoint = p; set = true; return; }
            set = true;
            MinPoint = new Point3d(Math.Min(MinPoint.X, p.X), Math.Min(MinPoint.Y, p.Y), Math.Min(MinPoint.Z, p.Z));
            MaxPoint = new Point3d(Math.Max(MaxPoint.X, p.X), Math.Max(MaxPoint.Y, p.Y), Math.Max(MaxPoint.Z, p.Z));
        }
        bool set;
        public void AddExtents(Extents3d e) { AddPoint(e.MinPoint); AddPoint(e.MaxPoint); }
        public void TransformBy(Matrix3d m) { var a = MinPoint.TransformBy(m); var b = MaxPoint.TransformBy(m); MinPoint = a; MaxPoint = a; set = true; AddPoint(b); }
        internal static Extents3d Of(IEnumerable<Point3d> pts)
        {
            var list = pts.ToList();
            if (list.Count == 0) throw new Runtime.Exception(ErrorStatus.InvalidInput, "no extents");
            var e = new Extents3d(list[0], list[0]) { set = true };
            foreach (var p in list) e.AddPoint(p);
            return e;
        }
        public override string ToString() => "(" + MinPoint + "," + MaxPoint + ")";
    }

    public struct Scale3d
    {
        public Scale3d(double f) : this(f, f, f) { }
        public Scale3d(double x, double y, double z) { X = x; Y = y; Z = z; }
        public double X { get; }
        public double Y { get; }
        public double Z { get; }
    }

    public abstract class Entity : DBObject
    {
        string layer = "0";
        [JsonProperty(Order = -6)]
        public string Layer { get => layer; set => layer = value ?? "0"; }
        public ObjectId LayerId
        {
            get
            {
                var db = Database ?? HostApplicationServices.WorkingDatabase;
                var lt = (LayerTable)db.LayerTableId.GetObject(OpenMode.ForRead);
                return lt.Has(layer) ? lt[layer] : ObjectId.Null;
            }
            set => layer = ((LayerTableRecord)value.GetObject(OpenMode.ForRead)).Name;
        }
        [JsonProperty(Order = -5)]
        public Color Color { get; set; } = Color.FromColorIndex(ColorMethod.ByLayer, 256);
        public int ColorIndex { get => Color.ColorIndex; set => Color = value == 256 ? Color.FromColorIndex(ColorMethod.ByLayer, 256) : value == 0 ? Color.FromColorIndex(ColorMethod.ByBlock, 0) : Color.FromColorIndex(ColorMethod.ByAci, (short)value); }
        public EntityColor EntityColor => Color.EntityColor;
        [JsonProperty(Order = -4, DefaultValueHandling = DefaultValueHandling.Ignore)]
        public string Linetype { get; set; } = "ByLayer";
        public LineWeight LineWeight { get; set; } = LineWeight.ByLayer;
        public Transparency Transparency { get; set; }
        [JsonProperty(Order = -3, DefaultValueHandling = DefaultValueHandling.Ignore)]
        public bool Invisible { get => !Visible; set => Visible = !value; }
        public bool Visible { get; set; } = true;
        public string BlockName => OwnerId.IsValid ? ((BlockTableRecord)OwnerId.GetObject(OpenMode.ForRead)).Name : "";
        /// <summary>
        /// Both overloads do nothing in this stub, unlike AutoCAD, where they set the layer, color,
        /// linetype and other properties from the current or the given database's defaults.
        /// </summary>
        public void SetDatabaseDefaults() { }
        public void SetDatabaseDefaults(Database db) { }
        /// <summary>
        /// Highlight and Draw do nothing in this stub, unlike AutoCAD, which highlights or redraws
        /// the entity on screen.
        /// </summary>
        public void Highlight() { }
        public void Draw() { }
        public void RecordGraphicsModified(bool b) { }
        /// <summary>The colour the entity is drawn with: its own, or its layer's when by layer.</summary>
        public short EffectiveColorIndex
        {
            get
            {
                if (!Color.IsByLayer) return Color.ColorIndex;
                var id = LayerId;
                return id.IsNull ? (short)7 : ((LayerTableRecord)id.GetObject(OpenMode.ForRead)).Color.ColorIndex;
            }
        }
        /// <summary>The points that bound the entity.</summary>
        protected abstract IEnumerable<Point3d> ExtentPoints();
        public virtual Extents3d GeometricExtents => Extents3d.Of(ExtentPoints());
        public Extents3d? Bounds { get { try { return GeometricExtents; } catch (Runtime.Exception) { return null; } } }
        public virtual void TransformBy(Matrix3d m) => throw new Runtime.Exception(ErrorStatus.NotImplementedYet, "TransformBy " + GetType().Name);
        public virtual Entity GetTransformedCopy(Matrix3d m) { var c = (Entity)Clone(); c.Database = null; c.handle = 0; c.TransformBy(m); return c; }
        public virtual void Explode(DBObjectCollection entitySet) => throw new Runtime.Exception(ErrorStatus.NotApplicable, "Explode " + GetType().Name);
        public override DBObject Clone() { var c = (Entity)base.Clone(); c.Database = null; c.handle = 0; c.OwnerId = ObjectId.Null; return c; }
        public void IntersectWith(Entity other, Intersect type, Point3dCollection points, IntPtr thisGsMarker, IntPtr otherGsMarker) => Intersections.Find(this, other, type, points);
        public void IntersectWith(Entity other, Intersect type, Point3dCollection points, long thisGsMarker, long otherGsMarker) => Intersections.Find(this, other, type, points);
        /// <summary>
        /// The plane argument is ignored in this stub, unlike AutoCAD, which intersects the curves
        /// as projected onto that plane.
        /// </summary>
        public void IntersectWith(Entity other, Intersect type, Plane plane, Point3dCollection points, IntPtr thisGsMarker, IntPtr otherGsMarker) => Intersections.Find(this, other, type, points);
        protected override bool SubWorldDraw(WorldDraw wd)
        {
            wd.SubEntityTraits.Color = EffectiveColorIndex;
            wd.SubEntityTraits.Layer = LayerId;
            wd.SubEntityTraits.LayerName = Layer;
            DrawGeometry(wd);
            return true;
        }
        /// <summary>Draws the entity's own geometry; the traits are already set.</summary>
        protected virtual void DrawGeometry(WorldDraw wd) { }
        public override string Describe() => "layer=" + Layer + " color=" + Color;
        internal static string F(double d) => d.ToString("0.####", CultureInfo.InvariantCulture);
        internal static string F(Point3d p) => "(" + F(p.X) + "," + F(p.Y) + "," + F(p.Z) + ")";
    }

    public enum Intersect { OnBothOperands = 0, ExtendThis = 1, ExtendArgument = 2, ExtendBoth = 3 }

    public abstract class Curve : Entity
    {
        public virtual Point3d StartPoint { get => GetPointAtParameter(StartParam); set => throw new Runtime.Exception(ErrorStatus.NotApplicable); }
        public virtual Point3d EndPoint { get => GetPointAtParameter(EndParam); set => throw new Runtime.Exception(ErrorStatus.NotApplicable); }
        public virtual double StartParam => 0;
        public abstract double EndParam { get; }
        public virtual bool Closed { get; set; }
        public virtual bool IsPlanar => true;
        public virtual double Area => 0;
        public virtual Vector3d Normal { get; set; } = Vector3d.ZAxis;
        /// <summary>The plane of a planar curve: through its start point, normal to it.</summary>
        public Plane GetPlane() => new Plane(StartPoint, Normal);
        public abstract Point3d GetPointAtParameter(double param);
        public abstract double GetDistanceAtParameter(double param);
        public abstract double GetParameterAtDistance(double dist);
        public Point3d GetPointAtDist(double dist) => GetPointAtParameter(GetParameterAtDistance(dist));
        /// <summary>
        /// In this stub, a point off the curve gives the parameter of the nearest point, unlike
        /// AutoCAD, which throws for a point that is not on the curve.
        /// </summary>
        public virtual double GetParameterAtPoint(Point3d p) => ClosestParam(p);
        /// <summary>
        /// In this stub, extend is ignored and the overload below also ignores direction, unlike
        /// AutoCAD, which searches the extended curve when extend is true and projects along the
        /// given direction.
        /// </summary>
        public Point3d GetClosestPointTo(Point3d p, bool extend) => GetPointAtParameter(ClosestParam(p));
        public Point3d GetClosestPointTo(Point3d p, Vector3d direction, bool extend) => GetClosestPointTo(p, extend);
        public virtual Vector3d GetFirstDerivative(double param)
        {
            double h = Math.Max(1e-7, (EndParam - StartParam) * 1e-7);
            double a = Math.Max(StartParam, param - h), b = Math.Min(EndParam, param + h);
            return (GetPointAtParameter(b) - GetPointAtParameter(a)) / (b - a);
        }
        public Vector3d GetFirstDerivative(Point3d p) => GetFirstDerivative(GetParameterAtPoint(p));
        public double GetLength() => GetDistanceAtParameter(EndParam) - GetDistanceAtParameter(StartParam);
        /// <summary>Nearest parameter by sampling, then refining by golden section.</summary>
        protected double ClosestParam(Point3d p)
        {
            int n = 200; double best = StartParam, bd = double.MaxValue, step = (EndParam - StartParam) / n;
            for (int i = 0; i <= n; i++) { double t = StartParam + i * step; double d = GetPointAtParameter(t).DistanceTo(p); if (d < bd) { bd = d; best = t; } }
            double lo = Math.Max(StartParam, best - step), hi = Math.Min(EndParam, best + step);
            for (int i = 0; i < 100; i++)
            {
                double m1 = lo + (hi - lo) * 0.382, m2 = lo + (hi - lo) * 0.618;
                if (GetPointAtParameter(m1).DistanceTo(p) < GetPointAtParameter(m2).DistanceTo(p)) hi = m2; else lo = m1;
            }
            return (lo + hi) / 2;
        }
        protected override IEnumerable<Point3d> ExtentPoints()
        {
            int n = 64;
            for (int i = 0; i <= n; i++) yield return GetPointAtParameter(StartParam + (EndParam - StartParam) * i / n);
        }
        public virtual DBObjectCollection GetOffsetCurves(double offsetDist) => throw new Runtime.Exception(ErrorStatus.NotImplementedYet, "GetOffsetCurves " + GetType().Name);
    }

    public class Line : Curve
    {
        public Line() { }
        public Line(Point3d start, Point3d end) { Start = start; End = end; }
        [JsonProperty("StartPoint")] Point3d Start;
        [JsonProperty("EndPoint")] Point3d End;
        public override Point3d StartPoint { get => Start; set => Start = value; }
        public override Point3d EndPoint { get => End; set => End = value; }
        public double Length => Start.DistanceTo(End);
        public double Angle => new Vector2d(End.X - Start.X, End.Y - Start.Y).Angle;
        public Vector3d Delta => End - Start;
        public override double EndParam => Length;
        public override Point3d GetPointAtParameter(double t) => Length == 0 ? Start : Start + (End - Start) * (t / Length);
        public override double GetDistanceAtParameter(double t) => t;
        public override double GetParameterAtDistance(double d) => d;
        public override void TransformBy(Matrix3d m) { Start = Start.TransformBy(m); End = End.TransformBy(m); }
        public override void Explode(DBObjectCollection set) => set.Add(new Line(Start, End) { Layer = Layer, Color = Color });
        protected override void DrawGeometry(WorldDraw wd) => wd.Geometry.WorldLine(Start, End);
        public override string Describe() => base.Describe() + " from " + F(Start) + " to " + F(End);
    }

    public class Circle : Curve
    {
        public Circle() { }
        public Circle(Point3d center, Vector3d normal, double radius) { Center = center; Normal = normal; Radius = radius; }
        [JsonProperty] public Point3d Center { get; set; }
        [JsonProperty] public double Radius { get; set; }
        public override double Area => Math.PI * Radius * Radius;
        public override bool Closed { get => true; set { } }
        public override double EndParam => 2 * Math.PI;
        /// <summary>
        /// Points lie in a plane parallel to XY through the center whatever Normal is, unlike
        /// AutoCAD, which places them in the circle's own plane; Arc computes its points the same
        /// way.
        /// </summary>
        public override Point3d GetPointAtParameter(double t) => Center + new Vector3d(Math.Cos(t) * Radius, Math.Sin(t) * Radius, 0);
        public override double GetDistanceAtParameter(double t) => t * Radius;
        public override double GetParameterAtDistance(double d) => d / Radius;
        /// <summary>
        /// Normal is left unchanged here, while AutoCAD transforms it along with the center.
        /// </summary>
        public override void TransformBy(Matrix3d m) { var e = Center + Vector3d.XAxis * Radius; Center = Center.TransformBy(m); Radius = Center.DistanceTo(e.TransformBy(m)); }
        protected override void DrawGeometry(WorldDraw wd) => wd.Geometry.Circle(Center, Radius, Normal);
        public override string Describe() => base.Describe() + " center " + F(Center) + " radius " + F(Radius);
    }

    public class Arc : Curve
    {
        public Arc() { }
        public Arc(Point3d center, double radius, double startAngle, double endAngle) { Center = center; Radius = radius; StartAngle = startAngle; EndAngle = endAngle; }
        public Arc(Point3d center, Vector3d normal, double radius, double startAngle, double endAngle) : this(center, radius, startAngle, endAngle) { Normal = normal; }
        [JsonProperty] public Point3d Center { get; set; }
        [JsonProperty] public double Radius { get; set; }
        [JsonProperty] public double StartAngle { get; set; }
        [JsonProperty] public double EndAngle { get; set; }
        /// <summary>Counter-clockwise sweep from StartAngle to EndAngle, in (0, 2π].</summary>
        public double TotalAngle { get { double a = EndAngle - StartAngle; while (a <= 0) a += 2 * Math.PI; while (a > 2 * Math.PI) a -= 2 * Math.PI; return a; } }
        public double Length => TotalAngle * Radius;
        public override double StartParam => StartAngle;
        public override double EndParam => StartAngle + TotalAngle;
        public override Point3d GetPointAtParameter(double t) => Center + new Vector3d(Math.Cos(t) * Radius, Math.Sin(t) * Radius, 0);
        public override double GetDistanceAtParameter(double t) => (t - StartAngle) * Radius;
        public override double GetParameterAtDistance(double d) => StartAngle + d / Radius;
        public override void TransformBy(Matrix3d m)
        {
            var s = StartPoint.TransformBy(m); var e = EndPoint.TransformBy(m); var c = Center.TransformBy(m);
            bool mirrored = (Vector3d.XAxis.TransformBy(m)).CrossProduct(Vector3d.YAxis.TransformBy(m)).Z < 0;
            Center = c; Radius = c.DistanceTo(s);
            double a1 = Math.Atan2(s.Y - c.Y, s.X - c.X), a2 = Math.Atan2(e.Y - c.Y, e.X - c.X);
            if (mirrored) { StartAngle = a2; EndAngle = a1; } else { StartAngle = a1; EndAngle = a2; }
        }
        protected override void DrawGeometry(WorldDraw wd) => wd.Geometry.CircularArc(Center, Radius, Normal, new Vector3d(Math.Cos(StartAngle), Math.Sin(StartAngle), 0), TotalAngle, ArcType.ArcSimple);
        public override string Describe() => base.Describe() + " center " + F(Center) + " radius " + F(Radius) + " angles " + F(StartAngle) + ".." + F(EndAngle);
    }

    public class DBPoint : Entity
    {
        public DBPoint() { }
        public DBPoint(Point3d position) { Position = position; }
        [JsonProperty] public Point3d Position { get; set; }
        protected override IEnumerable<Point3d> ExtentPoints() { yield return Position; }
        public override void TransformBy(Matrix3d m) => Position = Position.TransformBy(m);
        protected override void DrawGeometry(WorldDraw wd) => wd.Geometry.WorldLine(Position, Position);
        public override string Describe() => base.Describe() + " at " + F(Position);
    }
}
