// Stand-in for more entities of Autodesk.AutoCAD.DatabaseServices (AcDbMgd): polylines, texts, blocks,
// and curve intersections computed on the curves' geometry.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Runtime;
using Newtonsoft.Json;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Polyline : Curve
    {
        public class Vertex { public Point2d Point; public double Bulge, StartWidth, EndWidth; }
        [JsonProperty] internal List<Vertex> Vertices = new List<Vertex>();
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] bool closed;
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public double Elevation { get; set; }
        public override bool Closed { get => closed; set => closed = value; }
        public int NumberOfVertices => Vertices.Count;
        public bool HasBulges => Vertices.Any(v => v.Bulge != 0);
        public bool IsOnlyLines => !HasBulges;
        public void AddVertexAt(int index, Point2d pt, double bulge, double startWidth, double endWidth) => Vertices.Insert(index, new Vertex { Point = pt, Bulge = bulge, StartWidth = startWidth, EndWidth = endWidth });
        public Point2d GetPoint2dAt(int i) => Vertices[i].Point;
        /// <summary>
        /// Elevation becomes Z and Normal is not used, so the point is in world coordinates only
        /// when Normal is the Z axis; AutoCAD converts from the polyline's own plane using both
        /// values.
        /// </summary>
        public Point3d GetPoint3dAt(int i) => new Point3d(Vertices[i].Point.X, Vertices[i].Point.Y, Elevation);
        int Segments => Vertices.Count < 2 ? 0 : closed ? Vertices.Count : Vertices.Count - 1;
        public override double EndParam => Segments;
        public double Length => GetDistanceAtParameter(EndParam);
        /// <summary>Segment i: chord from vertex i to i+1, an arc when the bulge is not zero.</summary>
        void Segment(int i, out Point2d a, out Point2d b, out double bulge) { a = Vertices[i].Point; b = Vertices[(i + 1) % Vertices.Count].Point; bulge = Vertices[i].Bulge; }
        static Point2d ArcPoint(Point2d a, Point2d b, double bulge, double f)
        {
            if (bulge == 0) return new Point2d(a.X + (b.X - a.X) * f, a.Y + (b.Y - a.Y) * f);
            double theta = 4 * Math.Atan(bulge), chord = a.GetDistanceTo(b), r = chord / (2 * Math.Sin(theta / 2));
            var mid = new Point2d((a.X + b.X) / 2, (a.Y + b.Y) / 2); var dir = (b - a).GetNormal(); var left = dir.GetPerpendicularVector();
            double h = r * Math.Cos(theta / 2);
            var c = mid + left * h;
            double a0 = Math.Atan2(a.Y - c.Y, a.X - c.X), ang = a0 + theta * f;
            return new Point2d(c.X + Math.Abs(r) * Math.Cos(ang), c.Y + Math.Abs(r) * Math.Sin(ang));
        }
        static double SegLength(Point2d a, Point2d b, double bulge)
        {
            double chord = a.GetDistanceTo(b);
            if (bulge == 0 || chord == 0) return chord;
            double theta = 4 * Math.Atan(bulge);
            return Math.Abs(chord / (2 * Math.Sin(theta / 2)) * theta);
        }
        public override Point3d GetPointAtParameter(double t)
        {
            if (Vertices.Count == 0) throw new Runtime.Exception(ErrorStatus.InvalidInput);
            if (Segments == 0) return GetPoint3dAt(0);
            int i = Math.Max(0, Math.Min(Segments - 1, (int)Math.Floor(t)));
            Segment(i, out var a, out var b, out var bu);
            var p = ArcPoint(a, b, bu, t - i);
            return new Point3d(p.X, p.Y, Elevation);
        }
        public override double GetDistanceAtParameter(double t)
        {
            double d = 0; int i = 0;
            for (; i < Segments && i + 1 <= t; i++) { Segment(i, out var a, out var b, out var bu); d += SegLength(a, b, bu); }
            if (i < Segments && t > i) { Segment(i, out var a, out var b, out var bu); d += SegLength(a, b, bu) * (t - i); }
            return d;
        }
        public override double GetParameterAtDistance(double dist)
        {
            double d = 0;
            for (int i = 0; i < Segments; i++)
            {
                Segment(i, out var a, out var b, out var bu); double l = SegLength(a, b, bu);
                if (d + l >= dist) return i + (l == 0 ? 0 : (dist - d) / l);
                d += l;
            }
            return Segments;
        }
        public override double GetParameterAtPoint(Point3d p) => ClosestParam(p);
        /// <summary>The polyline moved sideways by the distance (positive: to the left of its direction),
        /// segments joined where their offset lines meet; for straight segments only.</summary>
        public override DBObjectCollection GetOffsetCurves(double offsetDist)
        {
            // Any bulge makes this throw NotImplementedYet in this stub, unlike AutoCAD, which
            // also offsets arc segments.
            if (HasBulges) return base.GetOffsetCurves(offsetDist);
            int n = Vertices.Count, segs = Segments;
            var lines = new List<(Point2d a, Vector2d d)>();
            for (int i = 0; i < segs; i++)
            {
                Point2d a = Vertices[i].Point, b = Vertices[(i + 1) % n].Point;
                var d = (b - a).GetNormal(); var left = new Vector2d(-d.Y, d.X) * offsetDist;
                lines.Add((a + left, d));
            }
            Point2d Meet(int i, int j)
            {
                var (p, u) = lines[i]; var (q, v) = lines[j];
                double c = u.X * v.Y - u.Y * v.X;
                if (Math.Abs(c) < 1e-12) return q;
                double t = ((q.X - p.X) * v.Y - (q.Y - p.Y) * v.X) / c;
                return p + u * t;
            }
            var r = new Polyline { Closed = Closed, Elevation = Elevation, Normal = Normal, Layer = Layer, Color = Color };
            for (int i = 0; i < n; i++)
            {
                Point2d pt;
                if (Closed) pt = Meet((i - 1 + segs) % segs, i);
                else if (i == 0) pt = lines[0].a;
                else if (i == n - 1) pt = lines[segs - 1].a + lines[segs - 1].d * (Vertices[i].Point - Vertices[i - 1].Point).Length;
                else pt = Meet(i - 1, i);
                r.AddVertexAt(i, pt, 0, 0, 0);
            }
            return new DBObjectCollection { r };
        }
        public override double Area
        {
            get
            {
                // Shoelace on the vertices plus the circular segments of the bulges.
                double s = 0; int n = Vertices.Count;
                for (int i = 0; i < n; i++) { var a = Vertices[i].Point; var b = Vertices[(i + 1) % n].Point; s += a.X * b.Y - b.X * a.Y; }
                double area = s / 2;
                for (int i = 0; i < Segments; i++)
                {
                    Segment(i, out var a, out var b, out var bu); if (bu == 0) continue;
                    double theta = 4 * Math.Atan(bu), r = a.GetDistanceTo(b) / (2 * Math.Sin(theta / 2));
                    area += r * r / 2 * (theta - Math.Sin(theta));
                }
                return Math.Abs(area);
            }
        }
        protected override IEnumerable<Point3d> ExtentPoints()
        {
            if (!HasBulges) return Vertices.Select((v, i) => GetPoint3dAt(i));
            return base.ExtentPoints();
        }
        public override void TransformBy(Matrix3d m)
        {
            bool mirrored = Vector3d.XAxis.TransformBy(m).CrossProduct(Vector3d.YAxis.TransformBy(m)).Z < 0;
            foreach (var v in Vertices) { var p = new Point3d(v.Point.X, v.Point.Y, Elevation).TransformBy(m); v.Point = new Point2d(p.X, p.Y); if (mirrored) v.Bulge = -v.Bulge; }
            if (Vertices.Count > 0) Elevation = new Point3d(0, 0, Elevation).TransformBy(m).Z;
        }
        public override void Explode(DBObjectCollection set)
        {
            for (int i = 0; i < Segments; i++)
            {
                Segment(i, out var a, out var b, out var bu);
                var pa = new Point3d(a.X, a.Y, Elevation); var pb = new Point3d(b.X, b.Y, Elevation);
                if (bu == 0) { set.Add(new Line(pa, pb) { Layer = Layer, Color = Color }); continue; }
                double theta = 4 * Math.Atan(bu); var mid = ArcPoint(a, b, bu, 0.5);
                var c = CircleThrough(a, mid, b); double r = c.GetDistanceTo(a);
                double sa = Math.Atan2(a.Y - c.Y, a.X - c.X), ea = Math.Atan2(b.Y - c.Y, b.X - c.X);
                set.Add(theta > 0 ? new Arc(new Point3d(c.X, c.Y, Elevation), r, sa, ea) { Layer = Layer, Color = Color } : new Arc(new Point3d(c.X, c.Y, Elevation), r, ea, sa) { Layer = Layer, Color = Color });
            }
        }
        internal static Point2d CircleThrough(Point2d a, Point2d b, Point2d c)
        {
            double d = 2 * (a.X * (b.Y - c.Y) + b.X * (c.Y - a.Y) + c.X * (a.Y - b.Y));
            double ux = ((a.X * a.X + a.Y * a.Y) * (b.Y - c.Y) + (b.X * b.X + b.Y * b.Y) * (c.Y - a.Y) + (c.X * c.X + c.Y * c.Y) * (a.Y - b.Y)) / d;
            double uy = ((a.X * a.X + a.Y * a.Y) * (c.X - b.X) + (b.X * b.X + b.Y * b.Y) * (a.X - c.X) + (c.X * c.X + c.Y * c.Y) * (b.X - a.X)) / d;
            return new Point2d(ux, uy);
        }
        protected override void DrawGeometry(WorldDraw wd)
        {
            var pts = new Point3dCollection();
            if (!HasBulges) { for (int i = 0; i < Vertices.Count; i++) pts.Add(GetPoint3dAt(i)); if (closed && Vertices.Count > 0) pts.Add(GetPoint3dAt(0)); }
            else foreach (var p in base.ExtentPoints()) pts.Add(p);
            wd.Geometry.Polyline(pts, Normal, IntPtr.Zero);
        }
        public override string Describe() => base.Describe() + (closed ? " closed" : "") + " vertices " + string.Join(" ", Vertices.Select((v, i) => F(GetPoint3dAt(i)) + (v.Bulge != 0 ? "b" + F(v.Bulge) : "")));
    }

    public enum Poly3dType { SimplePoly = 0, QuadSplinePoly = 1, CubicSplinePoly = 2 }

    public class Polyline3d : Curve, IEnumerable
    {
        public Polyline3d() { }
        /// <summary>
        /// The type argument is ignored in this stub, so every polyline is built as a simple one,
        /// while AutoCAD keeps the given type.
        /// </summary>
        public Polyline3d(Poly3dType type, Point3dCollection vertices, bool closed) { foreach (Point3d p in vertices) Points.Add(p); Closed = closed; }
        [JsonProperty] internal List<Point3d> Points = new List<Point3d>();
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] bool closed;
        public override bool Closed { get => closed; set => closed = value; }
        readonly List<long> vertexHandles = new List<long>();
        void SyncVertices()
        {
            if (Database == null) return;
            while (vertexHandles.Count < Points.Count) { var v = new PolylineVertex3d(Points[vertexHandles.Count]) { Index = vertexHandles.Count, Owner3d = this }; Database.AddObject(v, ObjectId); vertexHandles.Add(v.handle); }
        }
        internal void VertexMoved(PolylineVertex3d v) { if (v.Index < Points.Count) Points[v.Index] = v.Position; }
        public IEnumerator GetEnumerator() { SyncVertices(); return vertexHandles.Take(Points.Count).Select(h => new ObjectId(Database, h)).ToList().GetEnumerator(); }
        int Segments => Points.Count < 2 ? 0 : closed ? Points.Count : Points.Count - 1;
        public override double EndParam => Segments;
        public double Length => GetDistanceAtParameter(EndParam);
        public override Point3d GetPointAtParameter(double t)
        {
            if (Segments == 0) return Points[0];
            int i = Math.Max(0, Math.Min(Segments - 1, (int)Math.Floor(t)));
            var a = Points[i]; var b = Points[(i + 1) % Points.Count];
            return a + (b - a) * (t - i);
        }
        public override double GetDistanceAtParameter(double t)
        {
            double d = 0;
            for (int i = 0; i < Segments && i < t; i++) d += Points[i].DistanceTo(Points[(i + 1) % Points.Count]) * Math.Min(1, t - i);
            return d;
        }
        public override double GetParameterAtDistance(double dist)
        {
            double d = 0;
            for (int i = 0; i < Segments; i++)
            {
                double l = Points[i].DistanceTo(Points[(i + 1) % Points.Count]);
                if (d + l >= dist) return i + (l == 0 ? 0 : (dist - d) / l);
                d += l;
            }
            return Segments;
        }
        protected override IEnumerable<Point3d> ExtentPoints() => Points;
        public override void TransformBy(Matrix3d m) { for (int i = 0; i < Points.Count; i++) Points[i] = Points[i].TransformBy(m); }
        public override void Explode(DBObjectCollection set) { for (int i = 0; i < Segments; i++) set.Add(new Line(Points[i], Points[(i + 1) % Points.Count]) { Layer = Layer, Color = Color }); }
        protected override void DrawGeometry(WorldDraw wd)
        {
            var pts = new Point3dCollection(Points.ToArray());
            if (closed && Points.Count > 0) pts.Add(Points[0]);
            wd.Geometry.Polyline(pts, Vector3d.ZAxis, IntPtr.Zero);
        }
        public override string Describe() => base.Describe() + (closed ? " closed" : "") + " vertices " + string.Join(" ", Points.Select(F));
    }

    public class PolylineVertex3d : Entity
    {
        public PolylineVertex3d() { }
        public PolylineVertex3d(Point3d position) { position_ = position; }
        Point3d position_;
        internal int Index; internal Polyline3d Owner3d;
        public Point3d Position { get => position_; set { position_ = value; Owner3d?.VertexMoved(this); } }
        protected override IEnumerable<Point3d> ExtentPoints() { yield return position_; }
    }

    public enum TextHorizontalMode { TextLeft = 0, TextCenter = 1, TextRight = 2, TextAlign = 3, TextMid = 4, TextFit = 5 }
    public enum TextVerticalMode { TextBase = 0, TextBottom = 1, TextVerticalMid = 2, TextTop = 3 }
    public enum AttachmentPoint { TopLeft = 1, TopCenter = 2, TopRight = 3, MiddleLeft = 4, MiddleCenter = 5, MiddleRight = 6, BottomLeft = 7, BottomCenter = 8, BottomRight = 9, BaseLeft = 10, BaseCenter = 11, BaseRight = 12, BaseAlign = 13, BottomAlign = 14, MiddleAlign = 15, TopAlign = 16, BaseFit = 17, BottomFit = 18, MiddleFit = 19, TopFit = 20, BaseMid = 21, BottomMid = 22, MiddleMid = 23, TopMid = 24 }
    public enum FlowDirection { NotSet = 0, LeftToRight = 1, RightToLeft = 2, TopToBottom = 3, BottomToTop = 4, ByStyle = 5 }

    public class DBText : Entity
    {
        [JsonProperty] public Point3d Position { get; set; }
        [JsonProperty] public string TextString { get; set; } = "";
        [JsonProperty] public double Height { get; set; } = 2.5;
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public double Rotation { get; set; }
        [JsonProperty] public double WidthFactor { get; set; } = 1.0;
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public double Oblique { get; set; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string TextStyleName { get; set; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public TextHorizontalMode HorizontalMode { get; set; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public TextVerticalMode VerticalMode { get; set; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public Point3d AlignmentPoint { get; set; }
        public bool IsDefaultAlignment => HorizontalMode == TextHorizontalMode.TextLeft && VerticalMode == TextVerticalMode.TextBase;
        public Vector3d Normal { get; set; } = Vector3d.ZAxis;
        public double Thickness { get; set; }
        public ObjectId TextStyleId
        {
            get { var db = Database ?? HostApplicationServices.WorkingDatabase; var t = (TextStyleTable)db.TextStyleTableId.GetObject(OpenMode.ForRead); return t.Has(TextStyleName ?? "Standard") ? t[TextStyleName ?? "Standard"] : db.Textstyle; }
            set => TextStyleName = ((TextStyleTableRecord)value.GetObject(OpenMode.ForRead)).Name;
        }
        protected override IEnumerable<Point3d> ExtentPoints()
        {
            // The text width is estimated as height times width factor times character count,
            // unlike AutoCAD, which measures the text with its font.
            double w = Height * WidthFactor * Math.Max(1, TextString.Length); var d = new Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0); var u = new Vector3d(-Math.Sin(Rotation), Math.Cos(Rotation), 0);
            yield return Position; yield return Position + d * w; yield return Position + u * Height; yield return Position + d * w + u * Height;
        }
        public override void TransformBy(Matrix3d m)
        {
            var dir = new Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0).TransformBy(m); double s = dir.Length;
            Position = Position.TransformBy(m); AlignmentPoint = AlignmentPoint.TransformBy(m); Height *= s; Rotation = Math.Atan2(dir.Y, dir.X);
        }
        protected override void DrawGeometry(WorldDraw wd) => wd.Geometry.Text(IsDefaultAlignment ? Position : AlignmentPoint, Normal, new Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0), Height, WidthFactor, Oblique, TextString);
        public override string Describe() => base.Describe() + " at " + F(Position) + " height " + F(Height) + " \"" + TextString + "\"";
    }

    public class MText : Entity
    {
        [JsonProperty] public Point3d Location { get; set; }
        [JsonProperty] public string Contents { get; set; } = "";
        [JsonProperty] public double TextHeight { get; set; } = 2.5;
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public double Width { get; set; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public double Rotation { get; set; }
        [JsonProperty] public AttachmentPoint Attachment { get; set; } = AttachmentPoint.TopLeft;
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string TextStyleName { get; set; }
        public double Height { get; set; }
        public FlowDirection FlowDirection { get; set; } = FlowDirection.LeftToRight;
        public Vector3d Normal { get; set; } = Vector3d.ZAxis;
        public Vector3d Direction { get => new Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0); set => Rotation = Math.Atan2(value.Y, value.X); }
        public ObjectId TextStyleId
        {
            get { var db = Database ?? HostApplicationServices.WorkingDatabase; var t = (TextStyleTable)db.TextStyleTableId.GetObject(OpenMode.ForRead); return t.Has(TextStyleName ?? "Standard") ? t[TextStyleName ?? "Standard"] : db.Textstyle; }
            set => TextStyleName = ((TextStyleTableRecord)value.GetObject(OpenMode.ForRead)).Name;
        }
        /// <summary>The contents without format codes.</summary>
        public string Text => System.Text.RegularExpressions.Regex.Replace(Contents.Replace("\\P", "\n"), @"\\[A-Za-z][^;\\]*;|[{}]", "");
        /// <summary>
        /// Both sizes are estimated from character and line counts with fixed factors, unlike
        /// AutoCAD, which lays the text out with the font of its style.
        /// </summary>
        public double ActualWidth => TextHeight * Text.Split('\n').Max(l => l.Length) * 0.8;
        public double ActualHeight => TextHeight * Text.Split('\n').Length * 1.6667;
        protected override IEnumerable<Point3d> ExtentPoints() { yield return Location; yield return Location + Direction * ActualWidth - new Vector3d(-Direction.Y, Direction.X, 0) * ActualHeight; }
        public override void TransformBy(Matrix3d m) { var d = Direction.TransformBy(m); TextHeight *= d.Length; Location = Location.TransformBy(m); Direction = d; }
        public override void Explode(DBObjectCollection set) { foreach (var (line, i) in Text.Split('\n').Select((l, i) => (l, i))) set.Add(new DBText { Position = Location - new Vector3d(-Direction.Y, Direction.X, 0) * (TextHeight * (1 + 1.6667 * i)), TextString = line, Height = TextHeight, Rotation = Rotation, Layer = Layer, Color = Color }); }
        protected override void DrawGeometry(WorldDraw wd) => wd.Geometry.Text(Location, Normal, Direction, TextHeight, 1.0, 0, Contents);
        public override string Describe() => base.Describe() + " at " + F(Location) + " height " + F(TextHeight) + " \"" + Contents + "\"";
    }

    public class BlockReference : Entity
    {
        public BlockReference() { }
        public BlockReference(Point3d position, ObjectId blockTableRecord) { Position = position; BlockTableRecord = blockTableRecord; }
        [JsonProperty] public Point3d Position { get; set; }
        [JsonProperty("Block")] public ObjectId BlockTableRecord { get; set; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public double Rotation { get; set; }
        [JsonProperty] public Scale3d ScaleFactors { get; set; } = new Scale3d(1);
        public Vector3d Normal { get; set; } = Vector3d.ZAxis;
        public string Name => BlockTableRecord.IsValid ? ((BlockTableRecord)BlockTableRecord.GetObject(OpenMode.ForRead)).Name : "";
        [JsonProperty] readonly List<long> attributes = new List<long>();
        public AttributeCollection AttributeCollection => new AttributeCollection(this, attributes);
        public Matrix3d BlockTransform => Matrix3d.Displacement(Position.GetAsVector()) * Matrix3d.Rotation(Rotation, Normal, Point3d.Origin) * new Matrix3d(new[] { ScaleFactors.X, 0, 0, 0, 0, ScaleFactors.Y, 0, 0, 0, 0, ScaleFactors.Z, 0, 0, 0, 0, 1 });
        IEnumerable<Entity> BlockEntities() => BlockTableRecord.IsValid ? ((BlockTableRecord)BlockTableRecord.GetObject(OpenMode.ForRead)).Cast<ObjectId>().Select(id => id.GetObject(OpenMode.ForRead)).OfType<Entity>() : Enumerable.Empty<Entity>();
        protected override IEnumerable<Point3d> ExtentPoints()
        {
            var pts = new List<Point3d> { Position };
            foreach (var e in BlockEntities()) { var b = e.Bounds; if (b.HasValue) { pts.Add(b.Value.MinPoint.TransformBy(BlockTransform)); pts.Add(b.Value.MaxPoint.TransformBy(BlockTransform)); } }
            return pts;
        }
        /// <summary>
        /// Every scale factor is multiplied by the length of the transformed X axis, so non-uniform
        /// scaling and mirroring are not reproduced and Normal is not changed, unlike AutoCAD's
        /// transform of a block reference.
        /// </summary>
        public override void TransformBy(Matrix3d m) { var x = Vector3d.XAxis.RotateBy(Rotation, Vector3d.ZAxis).TransformBy(m); Position = Position.TransformBy(m); Rotation = Math.Atan2(x.Y, x.X); ScaleFactors = new Scale3d(ScaleFactors.X * x.Length, ScaleFactors.Y * x.Length, ScaleFactors.Z * x.Length); }
        public override void Explode(DBObjectCollection set) { foreach (var e in BlockEntities()) if (!(e is AttributeDefinition)) set.Add(e.GetTransformedCopy(BlockTransform)); }
        protected override void DrawGeometry(WorldDraw wd)
        {
            wd.Geometry.PushModelTransform(BlockTransform);
            foreach (var e in BlockEntities()) if (!(e is AttributeDefinition)) wd.Geometry.Draw(e);
            wd.Geometry.PopModelTransform();
            foreach (ObjectId id in AttributeCollection) wd.Geometry.Draw((Drawable)id.GetObject(OpenMode.ForRead));
        }
        public override string Describe() => base.Describe() + " block \"" + Name + "\" at " + F(Position) + " rotation " + F(Rotation) + " scale " + F(ScaleFactors.X);
    }

    public class AttributeCollection : IEnumerable
    {
        readonly BlockReference owner; readonly List<long> handles;
        internal AttributeCollection(BlockReference owner, List<long> handles) { this.owner = owner; this.handles = handles; }
        public int Count => handles.Count;
        public ObjectId this[int i] => new ObjectId(owner.Database, handles[i]);
        public IEnumerator GetEnumerator() => handles.Select(h => new ObjectId(owner.Database, h)).ToList().GetEnumerator();
    }

    public class AttributeDefinition : DBText
    {
        [JsonProperty] public string Tag { get; set; } = "";
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string Prompt { get; set; } = "";
    }

    public class AttributeReference : DBText
    {
        [JsonProperty] public string Tag { get; set; } = "";
    }

    /// <summary>Intersections of two curves: exact for lines, through fine chords for other curves.</summary>
    static class Intersections
    {
        internal static void Find(Entity a, Entity b, Intersect type, Point3dCollection result)
        {
            if (!(a is Curve ca) || !(b is Curve cb)) return;
            // Only lines are extended by the extend flags; arcs, circles and polylines never are.
            // Crossings are tested in XY alone, and each result takes its Z from the first curve's
            // chord. AutoCAD, by contrast, extends arcs as well and intersects the curves in 3D.
            var sa = Chords(ca, type == Intersect.ExtendThis || type == Intersect.ExtendBoth);
            var sb = Chords(cb, type == Intersect.ExtendArgument || type == Intersect.ExtendBoth);
            foreach (var p in sa) foreach (var q in sb)
                {
                    if (!SegSeg(p.Item1, p.Item2, q.Item1, q.Item2, out var x)) continue;
                    if (!result.Cast<Point3d>().Any(r => r.DistanceTo(x) < 1e-6)) result.Add(x);
                }
        }
        static List<Tuple<Point3d, Point3d>> Chords(Curve c, bool extend)
        {
            var list = new List<Tuple<Point3d, Point3d>>();
            if (c is Line l)
            {
                var d = l.EndPoint - l.StartPoint; double e = extend ? 1e6 : 0;
                list.Add(Tuple.Create(l.StartPoint - d * e, l.EndPoint + d * e));
                return list;
            }
            // Circles, arcs and bulged polylines are cut into 512 chords, so their intersection
            // points are only approximate, unlike AutoCAD's exact results; a polyline without
            // bulges gets one chord per segment.
            int n = c is Polyline pl && !pl.HasBulges ? (int)Math.Round(c.EndParam - c.StartParam) * 1 : 512;
            if (n <= 0) n = 1;
            double step = (c.EndParam - c.StartParam) / n;
            for (int i = 0; i < n; i++) list.Add(Tuple.Create(c.GetPointAtParameter(c.StartParam + i * step), c.GetPointAtParameter(c.StartParam + (i + 1) * step)));
            return list;
        }
        static bool SegSeg(Point3d p1, Point3d p2, Point3d p3, Point3d p4, out Point3d x)
        {
            x = Point3d.Origin;
            double d = (p2.X - p1.X) * (p4.Y - p3.Y) - (p2.Y - p1.Y) * (p4.X - p3.X);
            if (Math.Abs(d) < 1e-14) return false;
            double t = ((p3.X - p1.X) * (p4.Y - p3.Y) - (p3.Y - p1.Y) * (p4.X - p3.X)) / d;
            double u = ((p3.X - p1.X) * (p2.Y - p1.Y) - (p3.Y - p1.Y) * (p2.X - p1.X)) / d;
            const double eps = 1e-9;
            if (t < -eps || t > 1 + eps || u < -eps || u > 1 + eps) return false;
            x = p1 + (p2 - p1) * t;
            return true;
        }
    }
}
