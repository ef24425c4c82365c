// Stand-in for Civil 3D's sample lines and sections (Autodesk.Civil.DatabaseServices.SampleLineGroup,
// SampleLine, SectionSource, SectionViewGroup, SectionView) and their styles (SectionViewStyle,
// SampleLineStyle), plus the label-set and point-label style collections the same code reaches. A sample
// line is a line across an alignment at a station; a section view shows, for one sample line, the
// sampled surfaces' sections (offset/elevation along the line) and the objects projected into it.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil.DatabaseServices.Styles;
using Newtonsoft.Json;

namespace Autodesk.Civil
{
    public enum StyleConflictResolverType { Override = 0, Rename = 1, Skip = 2 }
}

namespace Autodesk.Civil.DatabaseServices
{
    /// <summary>
    /// This stub has only surface source types, and GetSectionSources offers only the drawing's
    /// surfaces. In Civil 3D a sample line group can also sample other sources, such as corridors
    /// and pipe networks.
    /// </summary>
    public enum SectionSourceType { TinSurface = 1, GridSurface = 5 }

    /// <summary>A group of sample lines along one alignment, and the surfaces it samples.</summary>
    public class SampleLineGroup : Entity
    {
        [JsonProperty] public ObjectId AlignmentId { get; set; }
        [JsonProperty] public List<ObjectId> SampledSourceIds { get; set; } = new List<ObjectId>();
        public override string DisplayName => "Sample Line Group";

        public static ObjectId Create(string name, ObjectId alignmentId)
        {
            if (alignmentId.IsNull || !(alignmentId.GetObject(OpenMode.ForRead) is Alignment)) throw new ArgumentException("not an alignment: " + alignmentId);
            var db = alignmentId.Database;
            var ms = (BlockTableRecord)db.CurrentSpaceId.GetObject(OpenMode.ForWrite);
            return ms.AppendEntity(new SampleLineGroup { Name = name, AlignmentId = alignmentId });
        }
        internal Alignment Alignment => (Alignment)AlignmentId.GetObject(OpenMode.ForRead);
        IEnumerable<SampleLine> Lines => Database.AllObjects.OfType<SampleLine>().Where(l => !l.IsErased && l.GroupId == ObjectId).OrderBy(l => l.Station);
        public ObjectIdCollection GetSampleLineIds() => new ObjectIdCollection(Lines.Select(l => l.ObjectId).ToArray());
        public SectionViewGroupCollection SectionViewGroups => new SectionViewGroupCollection(this);
        /// <summary>The surfaces of the drawing that the group can sample.</summary>
        public SectionSourceCollection GetSectionSources() => new SectionSourceCollection(this,
            Database.AllObjects.OfType<Surface>().Where(s => !s.IsErased).Select(s => new SectionSource(this, s.ObjectId, s is TinSurface ? SectionSourceType.TinSurface : SectionSourceType.GridSurface)).ToList());
        protected override IEnumerable<Point3d> ExtentPoints() => Enumerable.Empty<Point3d>();
        public override string Describe() => base.Describe() + "alignment=" + AlignmentId.Handle + " sample lines=" + Lines.Count() + " sampled=" + string.Join(",", SampledSourceIds.Select(i => i.Handle.ToString()));
    }

    public class SectionSource
    {
        readonly SampleLineGroup group;
        internal SectionSource(SampleLineGroup g, ObjectId id, SectionSourceType type) { group = g; SourceId = id; SourceType = type; }
        public ObjectId SourceId { get; }
        public SectionSourceType SourceType { get; }
        public bool IsSampled
        {
            get => group.SampledSourceIds.Contains(SourceId);
            set { group.SampledSourceIds.Remove(SourceId); if (value) group.SampledSourceIds.Add(SourceId); }
        }
    }
    public class SectionSourceCollection : IEnumerable
    {
        readonly List<SectionSource> items;
        internal SectionSourceCollection(SampleLineGroup g, List<SectionSource> items) { this.items = items; }
        public int Count => items.Count;
        public SectionSource this[int i] => items[i];
        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }

    /// <summary>A line across the group's alignment; Station is where it crosses it.</summary>
    public class SampleLine : Entity
    {
        [JsonProperty] public ObjectId GroupId { get; set; }
        [JsonProperty] public List<Point2d> Vertices { get; set; } = new List<Point2d>();
        [JsonProperty] double station;
        [JsonProperty] public bool LockToStation { get; set; } = true;
        public override string DisplayName => "Sample Line";

        public static ObjectId Create(string name, ObjectId groupId, Point2dCollection points)
        {
            var g = (SampleLineGroup)groupId.GetObject(OpenMode.ForRead);
            if (points.Count < 2) throw new ArgumentException("a sample line needs two points");
            var l = new SampleLine { Name = name, GroupId = groupId };
            foreach (Point2d p in points) l.Vertices.Add(p);
            l.station = l.Crossing(g.Alignment);
            var ms = (BlockTableRecord)g.Database.CurrentSpaceId.GetObject(OpenMode.ForWrite);
            return ms.AppendEntity(l);
        }

        /// <summary>The station where the line crosses the alignment (the nearest end's station if it does not).</summary>
        double Crossing(Alignment a)
        {
            double bestSta = 0, bestOff = double.MaxValue;
            for (int i = 0; i + 1 < Vertices.Count; i++)
            {
                double s1 = 0, o1 = 0, s2 = 0, o2 = 0;
                a.StationOffset(Vertices[i].X, Vertices[i].Y, ref s1, ref o1);
                a.StationOffset(Vertices[i + 1].X, Vertices[i + 1].Y, ref s2, ref o2);
                if (Math.Sign(o1) != Math.Sign(o2) || o1 == 0)
                {
                    double t = o1 == o2 ? 0 : o1 / (o1 - o2);
                    var p = Vertices[i] + (Vertices[i + 1] - Vertices[i]) * t;
                    double s = 0, o = 0;
                    a.StationOffset(p.X, p.Y, ref s, ref o);
                    return s;
                }
                if (Math.Abs(o1) < bestOff) { bestOff = Math.Abs(o1); bestSta = s1; }
                if (Math.Abs(o2) < bestOff) { bestOff = Math.Abs(o2); bestSta = s2; }
            }
            return bestSta;
        }

        Alignment Alignment => ((SampleLineGroup)GroupId.GetObject(OpenMode.ForRead)).Alignment;

        /// <summary>Setting the station moves the line along the alignment, each vertex keeping its offset.</summary>
        public double Station
        {
            get => station;
            set
            {
                if (LockToStation) throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.NotApplicable, "the sample line is locked to its station");
                var a = Alignment;
                if (value < a.StartingStation || value > a.EndingStation) throw new ArgumentOutOfRangeException(nameof(Station), "station " + value + " is not on the alignment");
                for (int i = 0; i < Vertices.Count; i++)
                {
                    double s = 0, o = 0, e = 0, n = 0;
                    a.StationOffset(Vertices[i].X, Vertices[i].Y, ref s, ref o);
                    a.PointLocation(value, o, ref e, ref n);
                    Vertices[i] = new Point2d(e, n);
                }
                station = value;
            }
        }

        /// <summary>Signed offsets (right positive) of the line's ends from the alignment.</summary>
        internal double OffsetOf(Point2d p)
        {
            double s = 0, o = 0;
            Alignment.StationOffset(p.X, p.Y, ref s, ref o);
            return o;
        }

        protected override IEnumerable<Point3d> ExtentPoints() => Vertices.Select(v => new Point3d(v.X, v.Y, 0));
        protected override void DrawGeometry(WorldDraw wd) => wd.Geometry.Polyline(new Point3dCollection(ExtentPoints().ToArray()), Vector3d.ZAxis, IntPtr.Zero);
        public override string Describe() => base.Describe() + "station=" + F(station) + " group=" + GroupId.Handle + " from " + P(ExtentPoints().First()) + " to " + P(ExtentPoints().Last());
        internal static string P(Point3d p) => "(" + F(p.X) + "," + F(p.Y) + "," + F(p.Z) + ")";
    }

    /// <summary>The section views made together for a sample line group.</summary>
    public class SectionViewGroup : DBObject
    {
        [JsonProperty] public string Name { get; set; } = "";
        [JsonProperty] public ObjectId SampleLineGroupId { get; set; }
        [JsonProperty] public List<ObjectId> SectionViewIds { get; set; } = new List<ObjectId>();
        public override string Describe() => "\"" + Name + "\" sample line group=" + SampleLineGroupId.Handle + " views=" + SectionViewIds.Count;
    }

    public class SectionViewGroupCollection : IEnumerable
    {
        readonly SampleLineGroup g;
        internal SectionViewGroupCollection(SampleLineGroup g) { this.g = g; }
        IEnumerable<SectionViewGroup> Live => g.Database.AllObjects.OfType<SectionViewGroup>().Where(v => !v.IsErased && v.SampleLineGroupId == g.ObjectId);
        public int Count => Live.Count();
        public IEnumerator GetEnumerator() => Live.ToList().GetEnumerator();

        /// <summary>One section view per sample line (by station), in a row to the right of the point.</summary>
        public SectionViewGroup Add(Point3d location)
        {
            var db = g.Database;
            var group = new SectionViewGroup { Name = "Section View Group - (" + (Count + 1) + ")", SampleLineGroupId = g.ObjectId };
            db.AddObject(group, db.NamedObjectsDictionaryId);
            var styles = new SectionViewStyleCollection(db);
            var ms = (BlockTableRecord)db.CurrentSpaceId.GetObject(OpenMode.ForWrite);
            double x = location.X;
            foreach (ObjectId lid in g.GetSampleLineIds())
            {
                var line = (SampleLine)lid.GetObject(OpenMode.ForRead);
                var v = new SectionView { Name = line.Name, ParentEntityId = lid, GroupId = group.ObjectId };
                if (styles.Count > 0) v.StyleId = styles[0];
                v.Sample(line, g);
                v.Location = new Point3d(x, location.Y, 0);
                x += v.Width + SectionView.Gap;
                group.SectionViewIds.Add(ms.AppendEntity(v));
            }
            return group;
        }
    }

    /// <summary>A sampled section: offset/elevation pairs of one source along the sample line.</summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class SectionData
    {
        [JsonProperty] public ObjectId SourceId { get; set; }
        [JsonProperty] public List<Point2d> Points { get; set; } = new List<Point2d>();
    }

    public class SectionView : Entity
    {
        internal const double Gap = 10, Margin = 2;
        [JsonProperty] public ObjectId ParentEntityId { get; set; }
        [JsonProperty] public ObjectId GroupId { get; set; }
        [JsonProperty] public Point3d Location { get; set; }
        [JsonProperty] public double OffsetLeft { get; set; }
        [JsonProperty] public double OffsetRight { get; set; }
        [JsonProperty] public double ElevationMin { get; set; }
        [JsonProperty] public double ElevationMax { get; set; }
        [JsonProperty] public List<SectionData> Sections { get; set; } = new List<SectionData>();
        [JsonProperty] public List<ObjectId> ProjectedObjectIds { get; set; } = new List<ObjectId>();
        public override string DisplayName => "Section View";
        internal double Width => OffsetRight - OffsetLeft + 2 * Margin;

        /// <summary>Samples each sampled surface of the group every metre along the sample line.</summary>
        internal void Sample(SampleLine line, SampleLineGroup g)
        {
            var a = line.Vertices.First(); var b = line.Vertices.Last();
            double oa = line.OffsetOf(a), ob = line.OffsetOf(b);
            OffsetLeft = Math.Min(oa, ob); OffsetRight = Math.Max(oa, ob);
            // This stub reads the surface at evenly spaced points about one drawing unit apart
            // along the straight line between the first and last vertices, so any grade break
            // between two samples is cut off. Civil 3D's surface sections follow the surface's own
            // breaks.
            double len = a.GetDistanceTo(b); int n = Math.Max(2, (int)Math.Ceiling(len));
            var elevations = new List<double>();
            foreach (var sid in g.SampledSourceIds)
            {
                if (!(sid.IsValid && sid.GetObject(OpenMode.ForRead) is Surface s)) continue;
                var data = new SectionData { SourceId = sid };
                for (int i = 0; i <= n; i++)
                {
                    var p = a + (b - a) * ((double)i / n);
                    try { double z = s.FindElevationAtXY(p.X, p.Y); data.Points.Add(new Point2d(oa + (ob - oa) * i / n, z)); elevations.Add(z); }
                    catch (System.Exception) { }
                }
                Sections.Add(data);
            }
            ElevationMin = elevations.Count > 0 ? Math.Floor(elevations.Min()) - Margin : 0;
            ElevationMax = elevations.Count > 0 ? Math.Ceiling(elevations.Max()) + Margin : 10;
        }

        /// <summary>Drawing coordinates of an (offset, elevation) of the section.</summary>
        public Point3d ToDrawing(double offset, double elevation) => new Point3d(Location.X + Margin + offset - OffsetLeft, Location.Y + elevation - ElevationMin, 0);

        protected override IEnumerable<Point3d> ExtentPoints()
        {
            yield return Location;
            yield return new Point3d(Location.X + Width, Location.Y + ElevationMax - ElevationMin, 0);
        }
        protected override void DrawGeometry(WorldDraw wd)
        {
            double h = ElevationMax - ElevationMin;
            wd.Geometry.Polyline(new Point3dCollection(new[] { Location, Location + new Vector3d(Width, 0, 0), Location + new Vector3d(Width, h, 0), Location + new Vector3d(0, h, 0), Location }), Vector3d.ZAxis, IntPtr.Zero);
            foreach (var s in Sections.Where(s => s.Points.Count > 1))
                wd.Geometry.Polyline(new Point3dCollection(s.Points.Select(p => ToDrawing(p.X, p.Y)).ToArray()), Vector3d.ZAxis, IntPtr.Zero);
        }
        public override string Describe() => base.Describe() + "sample line=" + ParentEntityId.Handle + " at " + SampleLine.P(Location) + " offsets " + F(OffsetLeft) + ".." + F(OffsetRight)
            + " elevations " + F(ElevationMin) + ".." + F(ElevationMax) + " sections=" + Sections.Count + " projected=" + string.Join(",", ProjectedObjectIds.Select(i => i.Handle.ToString()));
    }
}

namespace Autodesk.Civil.DatabaseServices.Styles
{
    public class SectionViewStyle : StyleBase
    {
        /// <summary>Copies the style into another drawing; Override replaces a style of the same name there.</summary>
        public ObjectId ExportTo(Database db, StyleConflictResolverType resolver)
        {
            var target = new SectionViewStyleCollection(db);
            if (target.Contains(Name))
            {
                if (resolver == StyleConflictResolverType.Skip) return target[Name];
                // In this stub, Override carries over only the description, because CopyFrom
                // copies nothing else. In Civil 3D, Override replaces the existing style's
                // settings with those of the exported style.
                if (resolver == StyleConflictResolverType.Override) { var old = (SectionViewStyle)target[Name].GetObject(OpenMode.ForWrite); old.CopyFrom(this); return old.ObjectId; }
            }
            var name = Name; int i = 1;
            while (target.Contains(name)) name = Name + "(" + (i++) + ")";
            var id = target.Add(name);
            ((SectionViewStyle)id.GetObject(OpenMode.ForWrite)).Description = Description;
            return id;
        }
        /// <summary>Takes the other style's settings (its description); the name stays.</summary>
        public void CopyFrom(RXObject other) { if (other is StyleBase s) Description = s.Description; }
    }
    public class SectionViewStyleCollection : StyleCollectionBase<SectionViewStyle>
    {
        public SectionViewStyleCollection(Database db) : base(db) { }
        public void Remove(int index) => this[index].GetObject(OpenMode.ForWrite).Erase();
    }
    public class SampleLineStyle : StyleBase { }
    /// <summary>Sample line styles; a drawing always has "Standard".</summary>
    public class SampleLineStyleCollection : StyleCollectionBase<SampleLineStyle>
    {
        public SampleLineStyleCollection(Database db) : base(db) { if (Count == 0) Add("Standard"); }
    }
    public class AlignmentLabelSetStyleCollection : StyleCollectionBase<AlignmentLabelSetStyle> { public AlignmentLabelSetStyleCollection(Database db) : base(db) { } }
    public class LabelSetStylesRoot
    {
        readonly Database db;
        internal LabelSetStylesRoot(Database db) { this.db = db; }
        public AlignmentLabelSetStyleCollection AlignmentLabelSetStyles => new AlignmentLabelSetStyleCollection(db);
    }
    public class PointLabelStylesRoot
    {
        readonly Database db;
        internal PointLabelStylesRoot(Database db) { this.db = db; }
        public LabelStyleCollection LabelStyles => new LabelStyleCollection(db);
    }

    public partial class StylesRoot
    {
        public SectionViewStyleCollection SectionViewStyles => new SectionViewStyleCollection(db);
        public SampleLineStyleCollection SampleLineStyles => new SampleLineStyleCollection(db);
        public LabelSetStylesRoot LabelSetStyles => new LabelSetStylesRoot(db);
    }
    public partial class LabelStylesRoot
    {
        public PointLabelStylesRoot PointLabelStyles => new PointLabelStylesRoot(db);
    }
}

namespace Autodesk.Civil.ApplicationServices
{
    public partial class CivilDocument : System.IDisposable
    {
        /// <summary>The Civil document of a side database is let go; the database keeps its objects.</summary>
        public void Dispose() { }
    }
}
