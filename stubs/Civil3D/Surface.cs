// Stand-in for Civil 3D's surfaces (Autodesk.Civil.DatabaseServices.Surface, TinSurface, TinVolumeSurface,
// GridSurface, GridVolumeSurface, their general and volume properties, boundaries and elevation analysis).
// A TIN surface keeps its points and triangles (Delaunay from added points, or the faces given by a LandXML
// file) and interpolates elevations on the triangle holding (x,y). A grid-volume surface keeps, at the nodes
// of a grid inside its boundaries, the comparison surface's elevation minus the base surface's.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Newtonsoft.Json;

namespace Autodesk.Civil
{
    public enum SurfaceBoundaryType { Outer = 0, Hide = 1, Show = 2, DataClip = 3 }
}

namespace Autodesk.Civil.DatabaseServices
{
    public class GeneralSurfaceProperties
    {
        public double MeanElevation { get; internal set; }
        public double MaximumElevation { get; internal set; }
        public double MinimumElevation { get; internal set; }
        public int NumberOfPoints { get; internal set; }
        public double MinimumCoordinateX { get; internal set; }
        public double MinimumCoordinateY { get; internal set; }
        public double MaximumCoordinateX { get; internal set; }
        public double MaximumCoordinateY { get; internal set; }
        internal static GeneralSurfaceProperties Of(IEnumerable<Point3d> points)
        {
            var l = points.ToList();
            if (l.Count == 0) return new GeneralSurfaceProperties();
            return new GeneralSurfaceProperties
            {
                NumberOfPoints = l.Count, MeanElevation = l.Average(p => p.Z), MaximumElevation = l.Max(p => p.Z), MinimumElevation = l.Min(p => p.Z),
                MinimumCoordinateX = l.Min(p => p.X), MinimumCoordinateY = l.Min(p => p.Y), MaximumCoordinateX = l.Max(p => p.X), MaximumCoordinateY = l.Max(p => p.Y),
            };
        }
    }

    /// <summary>Cut and fill of a volume surface: node differences times the cell area.</summary>
    public class VolumeSurfaceProperties
    {
        /// <summary>
        /// Only the two unadjusted volumes are kept here; Civil 3D's volume properties also report
        /// net and adjusted volumes.
        /// </summary>
        public double UnadjustedCutVolume { get; internal set; }
        public double UnadjustedFillVolume { get; internal set; }
    }

    [JsonObject(MemberSerialization.OptIn)]
    public class SurfaceAnalysisElevationData
    {
        public SurfaceAnalysisElevationData() { }
        public SurfaceAnalysisElevationData(double minimumElevation, double maximumElevation, Color scheme) { MinimumElevation = minimumElevation; MaximumElevation = maximumElevation; Scheme = scheme; }
        [JsonProperty] public double MinimumElevation { get; set; }
        [JsonProperty] public double MaximumElevation { get; set; }
        [JsonProperty] public Color Scheme { get; set; }
    }

    public class SurfaceAnalysis
    {
        readonly Surface s;
        internal SurfaceAnalysis(Surface s) { this.s = s; }
        public void SetElevationData(SurfaceAnalysisElevationData[] data) { s.ElevationRanges = (data ?? new SurfaceAnalysisElevationData[0]).ToList(); }
    }

    /// <summary>A boundary of a surface: its type and its outline in plan.</summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class SurfaceBoundary
    {
        [JsonProperty] public SurfaceBoundaryType BoundaryType { get; set; }
        [JsonProperty] public List<Point3d> Outline { get; set; } = new List<Point3d>();
        internal bool Contains(double x, double y)
        {
            bool inside = false; var p = Outline; int n = p.Count;
            for (int i = 0, j = n - 1; i < n; j = i++)
                if ((p[i].Y > y) != (p[j].Y > y) && x < (p[j].X - p[i].X) * (y - p[i].Y) / (p[j].Y - p[i].Y) + p[i].X) inside = !inside;
            return inside;
        }
    }

    public class SurfaceDefinitionBoundaries : IEnumerable
    {
        readonly Surface s;
        internal SurfaceDefinitionBoundaries(Surface s) { this.s = s; }
        public int Count => s.Boundaries.Count;
        /// <summary>Adds the plan outline of each entity (curves, polylines, feature lines) as a boundary.</summary>
        public void AddBoundaries(ObjectIdCollection entities, double midOrdinateDistance, SurfaceBoundaryType type, bool useNonDestructiveBreakline)
        {
            // midOrdinateDistance and useNonDestructiveBreakline are ignored here, while Civil 3D
            // uses the first to space points along curved segments; OutlineOf instead takes 16
            // points per unit of curve parameter (one for lines, line-only polylines and 3D
            // polylines), so an arc whose parameter runs from 0 to π gives ceil(π) = 4, times 16 =
            // 64 segments.
            foreach (ObjectId id in entities)
                s.Boundaries.Add(new SurfaceBoundary { BoundaryType = type, Outline = Surface.OutlineOf((Autodesk.AutoCAD.DatabaseServices.Entity)id.GetObject(OpenMode.ForRead)) });
        }
        public IEnumerator GetEnumerator() => s.Boundaries.GetEnumerator();
    }

    public abstract class Surface : Entity
    {
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] internal List<SurfaceBoundary> Boundaries { get; set; } = new List<SurfaceBoundary>();
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] internal List<SurfaceAnalysisElevationData> ElevationRanges { get; set; } = new List<SurfaceAnalysisElevationData>();
        public SurfaceAnalysis Analysis => new SurfaceAnalysis(this);
        public SurfaceDefinitionBoundaries BoundariesDefinition => new SurfaceDefinitionBoundaries(this);
        /// <summary>Elevation at (x,y); InvalidOperationException when (x,y) is off the surface.</summary>
        public abstract double FindElevationAtXY(double x, double y);
        public abstract GeneralSurfaceProperties GetGeneralProperties();
        /// <summary>
        /// An empty body: no surface here except the grid-volume one rebuilds anything, since TIN
        /// triangles are made at once by AddVertices and SetTriangles; Civil 3D's Rebuild rebuilds
        /// the surface from its definition.
        /// </summary>
        public virtual void Rebuild() { }
        /// <summary>Slope (rise over run) at (x,y), from elevations a centimetre around it.</summary>
        public double FindSlopeAtXY(double x, double y)
        {
            double z = FindElevationAtXY(x, y), h = 0.01;
            double D(double dx, double dy) { try { return (FindElevationAtXY(x + dx, y + dy) - z) / h; } catch (InvalidOperationException) { return -(FindElevationAtXY(x - dx, y - dy) - z) / h; } }
            double gx = D(h, 0), gy = D(0, h);
            return Math.Sqrt(gx * gx + gy * gy);
        }
        /// <summary>Whether (x,y) lies inside the outer boundaries (if any) and outside every hide boundary.</summary>
        internal bool InsideBoundaries(double x, double y)
        {
            // DataClip boundaries limit the surface at each look-up here just as outer ones do,
            // while in Civil 3D a data clip boundary only limits data added after it; Borders
            // below counts only Outer ones.
            var outer = Boundaries.Where(b => b.BoundaryType == SurfaceBoundaryType.Outer || b.BoundaryType == SurfaceBoundaryType.DataClip).ToList();
            if (outer.Count > 0 && !outer.Any(b => b.Contains(x, y))) return false;
            // Show boundaries are never consulted, so a hide boundary always wins; in Civil 3D a
            // show boundary displays again the area it encloses inside a hide boundary.
            return !Boundaries.Any(b => b.BoundaryType == SurfaceBoundaryType.Hide && b.Contains(x, y));
        }
        internal static InvalidOperationException OffSurface(double x, double y) =>
            new InvalidOperationException("point (" + x.ToString(CultureInfo.InvariantCulture) + "," + y.ToString(CultureInfo.InvariantCulture) + ") is not on the surface");
        /// <summary>The plan outline of an entity, as points.</summary>
        internal static List<Point3d> OutlineOf(Autodesk.AutoCAD.DatabaseServices.Entity e)
        {
            if (e is FeatureLine f) return f.GetPoints().Cast<Point3d>().ToList();
            if (e is Curve c)
            {
                var pts = new List<Point3d>();
                int per = e is Polyline pl && pl.IsOnlyLines || e is Polyline3d || e is Line ? 1 : 16;
                int n = Math.Max(1, (int)Math.Ceiling(c.EndParam - c.StartParam)) * per;
                for (int i = 0; i <= n; i++) pts.Add(c.GetPointAtParameter(c.StartParam + (c.EndParam - c.StartParam) * i / n));
                return pts;
            }
            throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NotApplicable, "boundary from " + e.GetType().Name);
        }
        /// <summary>The triangles the surface shows (TIN faces, or the two triangles of each grid cell), in plan.</summary>
        protected virtual IEnumerable<Point3d[]> DisplayTriangles() => Enumerable.Empty<Point3d[]>();
        /// <summary>The surface's border when it has no outer boundary.</summary>
        protected virtual List<Point3d> DefaultBorder() => new List<Point3d>();
        /// <summary>The outlines of its border: the outer boundaries, else the default border; closed.</summary>
        internal List<List<Point3d>> Borders()
        {
            var outer = Boundaries.Where(b => b.BoundaryType == SurfaceBoundaryType.Outer).Select(b => b.Outline.ToList()).ToList();
            if (outer.Count == 0 && DefaultBorder().Count > 2) outer.Add(DefaultBorder());
            foreach (var o in outer) if (o.Count > 0 && o[0].DistanceTo(o[o.Count - 1]) > 1e-9) o.Add(o[0]);
            return outer;
        }
        Styles.SurfaceStyle Style => StyleId.IsValid ? StyleId.GetObject(OpenMode.ForRead) as Styles.SurfaceStyle : null;
        bool Shows(Styles.SurfaceDisplayStyleType t) => Style == null || Style.GetDisplayStylePlan(t).Visible;
        /// <summary>What the surface's style shows, as one block reference (an anonymous block added to the
        /// drawing) holding a closed 3D polyline per border (when the style shows the border and the exterior
        /// boundaries) and per triangle (when it shows triangles).</summary>
        public override void Explode(DBObjectCollection entitySet)
        {
            var parts = new List<Autodesk.AutoCAD.DatabaseServices.Entity>();
            if (Shows(Styles.SurfaceDisplayStyleType.Border) && (Style == null || Style.BoundaryStyle.DisplayExteriorBoundaries))
                foreach (var b in Borders()) parts.Add(new Polyline3d(Poly3dType.SimplePoly, new Point3dCollection(b.Take(b.Count - 1).ToArray()), true) { Layer = Layer });
            if (Shows(Styles.SurfaceDisplayStyleType.Triangles))
                foreach (var t in DisplayTriangles()) parts.Add(new Polyline3d(Poly3dType.SimplePoly, new Point3dCollection(t), true) { Layer = Layer });
            var bt = (BlockTable)Database.BlockTableId.GetObject(OpenMode.ForWrite);
            int n = 1; while (bt.Has("*U" + n)) n++;
            var rec = new BlockTableRecord { Name = "*U" + n };
            var recId = bt.Add(rec);
            foreach (var e in parts) rec.AppendEntity(e);
            entitySet.Add(new BlockReference(Point3d.Origin, recId) { Layer = Layer });
        }
        protected static ObjectId Append(Database db, Surface s)
        {
            var bt = (BlockTable)db.BlockTableId.GetObject(OpenMode.ForRead);
            var ms = (BlockTableRecord)bt[BlockTableRecord.ModelSpace].GetObject(OpenMode.ForWrite);
            return ms.AppendEntity(s);
        }
        public override string Describe()
        {
            var p = GetGeneralProperties();
            return base.Describe() + " points=" + p.NumberOfPoints + " z=" + F(p.MinimumElevation) + ".." + F(p.MaximumElevation) + (Boundaries.Count > 0 ? " boundaries=" + Boundaries.Count : "");
        }
    }

    /// <summary>Triangle faces over points; elevations interpolated linearly on the triangle holding (x,y).</summary>
    public class TinSurface : Surface
    {
        [JsonProperty] public List<Point3d> Points { get; set; } = new List<Point3d>();
        [JsonProperty] public List<int[]> Triangles { get; set; } = new List<int[]>();
        public override string DisplayName => "TIN Surface";

        public static ObjectId Create(Database db, string name) => Append(db, new TinSurface { Name = name });
        public static ObjectId Create(string name, ObjectId styleId)
        {
            var id = Create(HostApplicationServices.WorkingDatabase, name);
            ((TinSurface)id.GetObject(OpenMode.ForWrite)).StyleId = styleId;
            return id;
        }
        /// <summary>Adds points and triangulates all points again (Delaunay).</summary>
        public void AddVertices(Point3dCollection points)
        {
            foreach (Point3d p in points) if (!Points.Any(q => Math.Abs(q.X - p.X) < 1e-9 && Math.Abs(q.Y - p.Y) < 1e-9)) Points.Add(p);
            Triangles = Delaunay(Points);
            index = null;
        }
        /// <summary>Host side (-LANDXMLIN): points and the faces given by the file (indices into points).</summary>
        public void SetTriangles(IList<Point3d> points, IList<int[]> faces)
        {
            Points = points.ToList(); Triangles = faces.Select(f => new[] { f[0], f[1], f[2] }).ToList(); index = null;
        }

        /// <summary>Host side (-LANDXMLIN, ImportXML): a TIN surface in model space for each &lt;Surface&gt; of a
        /// LandXML file, from its &lt;Pnts&gt; ("northing easting elevation") and visible &lt;Faces&gt;.</summary>
        public static List<ObjectId> CreateFromLandXml(Database db, string path)
        {
            var ids = new List<ObjectId>();
            foreach (var se in System.Xml.Linq.XDocument.Load(path).Descendants().Where(e => e.Name.LocalName == "Surface"))
            {
                var def = se.Elements().FirstOrDefault(e => e.Name.LocalName == "Definition");
                if (def == null) continue;
                var pts = new List<Point3d>(); var byId = new Dictionary<string, int>();
                foreach (var p in def.Descendants().Where(e => e.Name.LocalName == "P"))
                {
                    var v = p.Value.Split(new[] { ' ', '\t', '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries).Select(t => double.Parse(t, CultureInfo.InvariantCulture)).ToArray();
                    byId[(string)p.Attribute("id") ?? (pts.Count + 1).ToString()] = pts.Count;
                    pts.Add(new Point3d(v[1], v[0], v.Length > 2 ? v[2] : 0));
                }
                var faces = def.Descendants().Where(e => e.Name.LocalName == "F" && (string)e.Attribute("i") != "1")
                    .Select(f => f.Value.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries).Take(3).Select(t => byId[t]).ToArray()).ToList();
                var s = new TinSurface { Name = (string)se.Attribute("name") ?? "Surface" + (ids.Count + 1), Description = (string)se.Attribute("desc") ?? "" };
                if (faces.Count > 0) s.SetTriangles(pts, faces); else s.AddVertices(new Point3dCollection(pts.ToArray()));
                ids.Add(Append(db, s));
            }
            return ids;
        }

        public override double FindElevationAtXY(double x, double y)
        {
            if (!InsideBoundaries(x, y)) throw OffSurface(x, y);
            foreach (var t in Candidates(x, y))
            {
                Point3d a = Points[t[0]], b = Points[t[1]], c = Points[t[2]];
                double d = (b.Y - c.Y) * (a.X - c.X) + (c.X - b.X) * (a.Y - c.Y);
                if (Math.Abs(d) < 1e-12) continue;
                double l1 = ((b.Y - c.Y) * (x - c.X) + (c.X - b.X) * (y - c.Y)) / d;
                double l2 = ((c.Y - a.Y) * (x - c.X) + (a.X - c.X) * (y - c.Y)) / d;
                double l3 = 1 - l1 - l2;
                const double eps = -1e-9;
                if (l1 >= eps && l2 >= eps && l3 >= eps) return l1 * a.Z + l2 * b.Z + l3 * c.Z;
            }
            throw OffSurface(x, y);
        }

        public override GeneralSurfaceProperties GetGeneralProperties() =>
            GeneralSurfaceProperties.Of(Points.Where(p => Boundaries.Count == 0 || InsideBoundaries(p.X, p.Y)));

        protected override IEnumerable<Point3d> ExtentPoints() => Points;
        protected override IEnumerable<Point3d[]> DisplayTriangles() => Triangles.Select(t => new[] { Points[t[0]], Points[t[1]], Points[t[2]] });
        protected override void DrawGeometry(WorldDraw wd)
        {
            // Every triangle is drawn whatever the style says, whereas Civil 3D draws only what
            // the surface style shows; Explode above does consult the style.
            foreach (var t in Triangles) wd.Geometry.Polyline(new Point3dCollection { Points[t[0]], Points[t[1]], Points[t[2]], Points[t[0]] }, Vector3d.ZAxis, IntPtr.Zero);
        }

        // Bucket index of the triangles by their plan bounds, made on first look-up.
        Dictionary<long, List<int[]>> index; double cell, ox, oy;
        IEnumerable<int[]> Candidates(double x, double y)
        {
            if (Triangles.Count == 0) return Enumerable.Empty<int[]>();
            if (index == null)
            {
                index = new Dictionary<long, List<int[]>>();
                ox = Points.Min(p => p.X); oy = Points.Min(p => p.Y);
                double w = Points.Max(p => p.X) - ox, h = Points.Max(p => p.Y) - oy;
                cell = Math.Max(Math.Sqrt(Math.Max(w * h, 1e-9) / Triangles.Count) * 2, 1e-6);
                foreach (var t in Triangles)
                {
                    var ps = t.Select(i => Points[i]).ToList();
                    long i0 = (long)Math.Floor((ps.Min(p => p.X) - ox) / cell), i1 = (long)Math.Floor((ps.Max(p => p.X) - ox) / cell);
                    long j0 = (long)Math.Floor((ps.Min(p => p.Y) - oy) / cell), j1 = (long)Math.Floor((ps.Max(p => p.Y) - oy) / cell);
                    for (long i = i0; i <= i1; i++) for (long j = j0; j <= j1; j++)
                        { if (!index.TryGetValue(i * 1000003 + j, out var l)) index[i * 1000003 + j] = l = new List<int[]>(); l.Add(t); }
                }
            }
            long ci = (long)Math.Floor((x - ox) / cell), cj = (long)Math.Floor((y - oy) / cell);
            var found = new List<int[]>();
            for (long i = ci - 1; i <= ci + 1; i++) for (long j = cj - 1; j <= cj + 1; j++)
                if (index.TryGetValue(i * 1000003 + j, out var l)) found.AddRange(l);
            return found.Distinct();
        }

        /// <summary>Bowyer-Watson Delaunay triangulation of the points in plan.</summary>
        internal static List<int[]> Delaunay(List<Point3d> pts)
        {
            int n = pts.Count;
            if (n < 3) return new List<int[]>();
            double minX = pts.Min(p => p.X), minY = pts.Min(p => p.Y), maxX = pts.Max(p => p.X), maxY = pts.Max(p => p.Y);
            double d = Math.Max(maxX - minX, maxY - minY) * 20 + 1, mx = (minX + maxX) / 2, my = (minY + maxY) / 2;
            var xy = pts.Select(p => new Point2d(p.X, p.Y)).ToList();
            xy.Add(new Point2d(mx - d, my - d)); xy.Add(new Point2d(mx + d, my - d)); xy.Add(new Point2d(mx, my + d));
            var tris = new List<int[]> { new[] { n, n + 1, n + 2 } };
            for (int k = 0; k < n; k++)
            {
                var p = xy[k];
                var bad = tris.Where(t => InCircle(xy[t[0]], xy[t[1]], xy[t[2]], p)).ToList();
                var edges = new List<(int, int)>();
                foreach (var t in bad)
                    for (int e = 0; e < 3; e++)
                    {
                        int a = t[e], b = t[(e + 1) % 3];
                        int shared = edges.FindIndex(q => q.Item1 == b && q.Item2 == a || q.Item1 == a && q.Item2 == b);
                        if (shared >= 0) edges.RemoveAt(shared); else edges.Add((a, b));
                    }
                tris.RemoveAll(t => bad.Contains(t));
                foreach (var (a, b) in edges) tris.Add(new[] { a, b, k });
            }
            return tris.Where(t => t.All(i => i < n)).Where(t => Math.Abs(Cross(xy[t[0]], xy[t[1]], xy[t[2]])) > 1e-12).ToList();
        }
        static double Cross(Point2d a, Point2d b, Point2d c) => (b.X - a.X) * (c.Y - a.Y) - (b.Y - a.Y) * (c.X - a.X);
        static bool InCircle(Point2d a, Point2d b, Point2d c, Point2d p)
        {
            if (Cross(a, b, c) < 0) { var t = b; b = c; c = t; }
            double ax = a.X - p.X, ay = a.Y - p.Y, bx = b.X - p.X, by = b.Y - p.Y, cx = c.X - p.X, cy = c.Y - p.Y;
            return (ax * ax + ay * ay) * (bx * cy - cx * by) - (bx * bx + by * by) * (ax * cy - cx * ay) + (cx * cx + cy * cy) * (ax * by - bx * ay) > 0;
        }
    }

    /// <summary>Elevation difference of two surfaces (comparison minus base), at any (x,y) on both.</summary>
    public class TinVolumeSurface : Surface
    {
        [JsonProperty] public ObjectId BaseSurfaceId { get; set; }
        [JsonProperty] public ObjectId ComparisonSurfaceId { get; set; }
        /// <summary>The host names a volume surface by the kind of surface it is built as (the code finds
        /// grid-volume surfaces among "Grid Surface"s).</summary>
        public override string DisplayName => "TIN Surface";
        public static ObjectId Create(string name, ObjectId baseSurfaceId, ObjectId comparisonSurfaceId) =>
            Append(baseSurfaceId.Database, new TinVolumeSurface { Name = name, BaseSurfaceId = baseSurfaceId, ComparisonSurfaceId = comparisonSurfaceId });
        Surface Base => (Surface)BaseSurfaceId.GetObject(OpenMode.ForRead);
        Surface Comparison => (Surface)ComparisonSurfaceId.GetObject(OpenMode.ForRead);
        public override double FindElevationAtXY(double x, double y)
        {
            if (!InsideBoundaries(x, y)) throw OffSurface(x, y);
            return Comparison.FindElevationAtXY(x, y) - Base.FindElevationAtXY(x, y);
        }
        /// <summary>
        /// Only the comparison surface's points that lie on this volume surface count, each with
        /// its elevation difference; a comparison surface that is not a TIN gives all zeros. Civil
        /// 3D builds a TIN volume surface from the points of both surfaces, and its
        /// TinVolumeSurface also has GetVolumeProperties, which this stub lacks.
        /// </summary>
        public override GeneralSurfaceProperties GetGeneralProperties() =>
            GeneralSurfaceProperties.Of(Comparison is TinSurface c ? c.Points.Where(p => { try { FindElevationAtXY(p.X, p.Y); return true; } catch (InvalidOperationException) { return false; } }).Select(p => new Point3d(p.X, p.Y, FindElevationAtXY(p.X, p.Y))) : Enumerable.Empty<Point3d>());
        protected override IEnumerable<Point3d> ExtentPoints() { var p = Comparison.GeometricExtents; return new[] { p.MinPoint, p.MaxPoint }; }
    }

    /// <summary>Values at the nodes of a grid (spacing SpacingX × SpacingY, nodes at whole multiples of the
    /// spacing); between nodes the value is interpolated on the two triangles of the cell.</summary>
    public abstract class GridNodeSurface : Surface
    {
        [JsonProperty] public double SpacingX { get; set; }
        [JsonProperty] public double SpacingY { get; set; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public double Orientation { get; set; }
        [JsonProperty] internal long I0 { get; set; }
        [JsonProperty] internal long J0 { get; set; }
        [JsonProperty] internal int Columns { get; set; }
        [JsonProperty] internal int Rows { get; set; }
        /// <summary>Row by row (j), then column (i); null where the grid has no value.</summary>
        [JsonProperty] internal List<double?> Nodes { get; set; } = new List<double?>();
        internal double? Node(long i, long j) => i < I0 || j < J0 || i >= I0 + Columns || j >= J0 + Rows ? null : Nodes[(int)((j - J0) * Columns + (i - I0))];
        internal IEnumerable<Point3d> NodePoints()
        {
            for (int j = 0; j < Rows; j++) for (int i = 0; i < Columns; i++)
                { var v = Nodes[j * Columns + i]; if (v.HasValue) yield return new Point3d((I0 + i) * SpacingX, (J0 + j) * SpacingY, v.Value); }
        }
        public override double FindElevationAtXY(double x, double y)
        {
            if (Columns == 0 || !InsideBoundaries(x, y)) throw OffSurface(x, y);
            double u = x / SpacingX, v = y / SpacingY;
            long i = (long)Math.Floor(u + 1e-9), j = (long)Math.Floor(v + 1e-9);
            if (i == I0 + Columns - 1 && Math.Abs(u - i) < 1e-9) i--;
            if (j == J0 + Rows - 1 && Math.Abs(v - j) < 1e-9) j--;
            double fu = Math.Max(0, u - i), fv = Math.Max(0, v - j);
            var z00 = Node(i, j); var z11 = Node(i + 1, j + 1);
            var z10 = Node(i + 1, j); var z01 = Node(i, j + 1);
            if (z00 == null || z11 == null) throw OffSurface(x, y);
            if (fu >= fv) { if (z10 == null) throw OffSurface(x, y); return z00.Value + fu * (z10.Value - z00.Value) + fv * (z11.Value - z10.Value); }
            if (z01 == null) throw OffSurface(x, y);
            return z00.Value + fv * (z01.Value - z00.Value) + fu * (z11.Value - z01.Value);
        }
        public override GeneralSurfaceProperties GetGeneralProperties() => GeneralSurfaceProperties.Of(NodePoints());
        protected override IEnumerable<Point3d> ExtentPoints() => NodePoints();
        /// <summary>The cells whose four corners have values, as (lower-left, lower-right, upper-right, upper-left).</summary>
        IEnumerable<Point3d[]> Cells()
        {
            for (long j = J0; j < J0 + Rows - 1; j++) for (long i = I0; i < I0 + Columns - 1; i++)
                {
                    double?[] z = { Node(i, j), Node(i + 1, j), Node(i + 1, j + 1), Node(i, j + 1) };
                    if (z.Any(v => v == null)) continue;
                    yield return new[] { new Point3d(i * SpacingX, j * SpacingY, z[0].Value), new Point3d((i + 1) * SpacingX, j * SpacingY, z[1].Value),
                        new Point3d((i + 1) * SpacingX, (j + 1) * SpacingY, z[2].Value), new Point3d(i * SpacingX, (j + 1) * SpacingY, z[3].Value) };
                }
        }
        protected override IEnumerable<Point3d[]> DisplayTriangles() => Cells().SelectMany(c => new[] { new[] { c[0], c[1], c[2] }, new[] { c[0], c[2], c[3] } });
        protected override List<Point3d> DefaultBorder()
        {
            var p = NodePoints().ToList();
            if (p.Count == 0) return new List<Point3d>();
            double x0 = p.Min(q => q.X), y0 = p.Min(q => q.Y), x1 = p.Max(q => q.X), y1 = p.Max(q => q.Y);
            return new List<Point3d> { new Point3d(x0, y0, 0), new Point3d(x1, y0, 0), new Point3d(x1, y1, 0), new Point3d(x0, y1, 0) };
        }
        /// <summary>The border; with an elevation analysis, each cell filled in the colour of the band that
        /// holds its mean value.</summary>
        protected override void DrawGeometry(WorldDraw wd)
        {
            short own = wd.SubEntityTraits.Color;
            foreach (var c in ElevationRanges.Count == 0 ? Enumerable.Empty<Point3d[]>() : Cells())
            {
                double z = c.Average(p => p.Z);
                var band = ElevationRanges.FirstOrDefault(r => r.MinimumElevation <= z && z <= r.MaximumElevation);
                if (band?.Scheme == null) continue;
                wd.SubEntityTraits.Color = band.Scheme.ColorIndex;
                wd.Geometry.Polygon(new Point3dCollection(c.Select(p => new Point3d(p.X, p.Y, 0)).ToArray()));
            }
            wd.SubEntityTraits.Color = own;
            foreach (var b in Borders()) wd.Geometry.Polyline(new Point3dCollection(b.ToArray()), Vector3d.ZAxis, IntPtr.Zero);
        }
        /// <summary>Fills the nodes over the plan box from the value function (null: no value there).</summary>
        protected void Sample(double minX, double minY, double maxX, double maxY, Func<double, double, double?> value)
        {
            I0 = (long)Math.Ceiling(minX / SpacingX - 1e-9); J0 = (long)Math.Ceiling(minY / SpacingY - 1e-9);
            Columns = Math.Max(0, (int)(Math.Floor(maxX / SpacingX + 1e-9) - I0 + 1)); Rows = Math.Max(0, (int)(Math.Floor(maxY / SpacingY + 1e-9) - J0 + 1));
            Nodes = new List<double?>(Columns * Rows);
            for (int j = 0; j < Rows; j++) for (int i = 0; i < Columns; i++)
                {
                    double x = (I0 + i) * SpacingX, y = (J0 + j) * SpacingY;
                    Nodes.Add(InsideBoundaries(x, y) ? value(x, y) : null);
                }
        }
    }

    /// <summary>
    /// No member here creates or fills a plain grid surface, so its grid stays empty (Columns 0)
    /// and every elevation look-up throws; Civil 3D's GridSurface has a Create method.
    /// </summary>
    public class GridSurface : GridNodeSurface
    {
        public override string DisplayName => "Grid Surface";
    }

    public class GridVolumeSurface : GridNodeSurface
    {
        [JsonProperty] public ObjectId BaseSurfaceId { get; set; }
        [JsonProperty] public ObjectId ComparisonSurfaceId { get; set; }
        public override string DisplayName => "Grid Surface";

        public static ObjectId Create(string name, ObjectId baseSurfaceId, ObjectId comparisonSurfaceId, double spacingX, double spacingY, double orientation)
        {
            if (!(spacingX > 0) || !(spacingY > 0)) throw new ArgumentException("grid spacing must be positive");
            // Orientation is stored, but Sample lays the grid along the x and y axes regardless;
            // Civil 3D turns the grid by the orientation angle.
            var s = new GridVolumeSurface { Name = name, BaseSurfaceId = baseSurfaceId, ComparisonSurfaceId = comparisonSurfaceId, SpacingX = spacingX, SpacingY = spacingY, Orientation = orientation };
            var id = Append(baseSurfaceId.Database, s);
            s.Rebuild();
            return id;
        }
        /// <summary>Samples comparison minus base at every node both surfaces (and the boundaries) cover.</summary>
        public override void Rebuild()
        {
            var b = (Surface)BaseSurfaceId.GetObject(OpenMode.ForRead);
            var c = (Surface)ComparisonSurfaceId.GetObject(OpenMode.ForRead);
            var pb = b.GetGeneralProperties(); var pc = c.GetGeneralProperties();
            double minX = Math.Max(pb.MinimumCoordinateX, pc.MinimumCoordinateX), minY = Math.Max(pb.MinimumCoordinateY, pc.MinimumCoordinateY);
            double maxX = Math.Min(pb.MaximumCoordinateX, pc.MaximumCoordinateX), maxY = Math.Min(pb.MaximumCoordinateY, pc.MaximumCoordinateY);
            var outer = Boundaries.Where(x => x.BoundaryType == SurfaceBoundaryType.Outer).SelectMany(x => x.Outline).ToList();
            if (outer.Count > 0)
            {
                minX = Math.Max(minX, outer.Min(p => p.X)); minY = Math.Max(minY, outer.Min(p => p.Y));
                maxX = Math.Min(maxX, outer.Max(p => p.X)); maxY = Math.Min(maxY, outer.Max(p => p.Y));
            }
            Sample(minX, minY, maxX, maxY, (x, y) =>
            {
                try { return c.FindElevationAtXY(x, y) - b.FindElevationAtXY(x, y); }
                catch (InvalidOperationException) { return null; }
            });
            base.Rebuild();
        }
        public VolumeSurfaceProperties GetVolumeProperties()
        {
            // Each node counts a whole SpacingX × SpacingY cell, border nodes included, so a 2×2
            // node grid at spacing 10 with every difference 1 gives 4 × 100 = 400 fill, though the
            // ground it covers is one 10×10 cell holding 100; Civil 3D reckons the volume over the
            // grid cells.
            var v = NodePoints().Select(p => p.Z * SpacingX * SpacingY).ToList();
            return new VolumeSurfaceProperties { UnadjustedFillVolume = v.Where(z => z > 0).Sum(), UnadjustedCutVolume = -v.Where(z => z < 0).Sum() };
        }
    }
}
