// Stand-in for Civil 3D's alignments (AeccDbMgd): Autodesk.Civil.DatabaseServices.Alignment, its entities
// (line, arc, spiral and the groups SCS/SC/CS, SSCSS/SSC/CSS, STS/ST/TS/SS with their sub-entities), station
// equations, PointLocation/StationOffset, and CivilDocument.GetAlignmentIds.
// The alignment keeps its layout as a list of AlignmentEntityDefinition (saved in the drawing file) and
// computes every entity's stations, points, directions, radii and spiral A from it with real math:
// lines, circular arcs and clothoids (curvature linear in length). Directions are radians counterclockwise
// from the drawing's X axis, as AutoCAD angles; offsets are positive to the right of the alignment.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.Civil.DatabaseServices;
using Newtonsoft.Json;

namespace Autodesk.Civil
{
    public enum SpiralDirectionType { DirectionLeft = 1, DirectionRight = 2 }
    public enum StationEquationType { Increasing = 1, Decreasing = 2 }
    public enum AlignmentGeometryPointStationType { None = 0, PI = 1, TS = 2, SC = 3, CS = 4, ST = 5, PC = 6, PT = 7, CPI = 8, SPI = 9, BP = 10, EP = 11 }
}

namespace Autodesk.Civil.ApplicationServices
{
    public partial class CivilDocument
    {
        /// <summary>Every alignment of the drawing, in handle order.</summary>
        public ObjectIdCollection GetAlignmentIds() =>
            new ObjectIdCollection(Database.AllObjects.OfType<Alignment>().Where(a => !a.IsErased).Select(a => a.ObjectId).ToArray());
    }
}

namespace Autodesk.Civil.DatabaseServices
{
    public enum AlignmentEntityType
    {
        Line = 257, Arc = 258, Spiral = 259,
        SpiralCurveSpiral = 260, SpiralLineSpiral = 261, SpiralLine = 262, LineSpiral = 263, SpiralCurve = 264, CurveSpiral = 265,
        SpiralSpiralCurveSpiralSpiral = 266, MultipleSegments = 267, SpiralSpiral = 268, SpiralSpiralCurve = 269, CurveSpiralSpiral = 270,
        CurveLineCurve = 271, CurveReverseCurve = 272, CurveCurveReverseCurve = 273, SpiralCurveSpiralCurveSpiral = 274, SpiralCurveSpiralSpiralCurveSpiral = 275,
    }
    public enum AlignmentSubEntityType { Line = 1, Arc = 2, Spiral = 3 }
    /// <summary>One element or group of the layout, as the drawing file holds it (the stand-in's own shape).
    /// Type: Line, Arc, Spiral, or a group type whose Parts are its Line/Arc/Spiral pieces in order.
    /// Start [x,y] and Direction are optional: left out, an element starts where the one before ends.
    /// Line: Length, or End [x,y]. Arc: Radius, Turn "Left"/"Right", and Length or End [x,y] (the minor arc).
    /// Spiral: RadiusIn, RadiusOut (0 = infinite, a tangent end), Turn, and Length or A.</summary>
    public class AlignmentEntityDefinition
    {
        public AlignmentEntityType Type;
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public double[] Start;
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public double? Direction;
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public double[] End;
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public double Length;
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public double Radius;
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public double RadiusIn;
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public double RadiusOut;
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public double A;
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string Turn;
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public List<AlignmentEntityDefinition> Parts;
    }

    /// <summary>One placed piece of geometry (line, arc or clothoid) with its start station, point and direction.</summary>
    internal class AlignmentPiece
    {
        public AlignmentSubEntityType Kind;
        public double StartStation, Length, Direction0, K0, K1; // curvatures as magnitudes (1/radius)
        public int Sign; // +1 left (counterclockwise), -1 right
        public Point2d Start;
        public double EndStation => StartStation + Length;
        public double DirectionAt(double s) => Direction0 + Sign * (K0 * s + (K1 - K0) * s * s / (2 * Length));
        public Point2d PointAt(double s)
        {
            if (Kind == AlignmentSubEntityType.Line || K0 == 0 && K1 == 0)
                return new Point2d(Start.X + s * Math.Cos(Direction0), Start.Y + s * Math.Sin(Direction0));
            if (Kind == AlignmentSubEntityType.Arc)
            {
                double r = 1 / K0, t = DirectionAt(s);
                return new Point2d(Start.X + Sign * r * (Math.Sin(t) - Math.Sin(Direction0)), Start.Y + Sign * r * (Math.Cos(Direction0) - Math.Cos(t)));
            }
            // Clothoid: integrate the unit tangent by Simpson's rule.
            int n = 200; double h = s / n, x = 0, y = 0;
            for (int i = 0; i <= n; i++)
            {
                double w = i == 0 || i == n ? 1 : i % 2 == 1 ? 4 : 2, t = DirectionAt(i * h);
                x += w * Math.Cos(t); y += w * Math.Sin(t);
            }
            return new Point2d(Start.X + x * h / 3, Start.Y + y * h / 3);
        }
        public Point2d EndPoint => PointAt(Length);
        public double EndDirection => DirectionAt(Length);
        public double RadiusIn => K0 == 0 ? double.PositiveInfinity : 1 / K0;
        public double RadiusOut => K1 == 0 ? double.PositiveInfinity : 1 / K1;
        public double A => Kind == AlignmentSubEntityType.Spiral ? Math.Sqrt(Length / Math.Abs(K1 - K0)) : 0;
        public Point2d Center => new Point2d(Start.X - Sign * Math.Sin(Direction0) / K0, Start.Y + Sign * Math.Cos(Direction0) / K0);

        static double Norm(double a) { a %= 2 * Math.PI; return a < 0 ? a + 2 * Math.PI : a; }
        internal static double Normalize(double a) => Norm(a);

        /// <summary>Places one Line/Arc/Spiral definition after the previous piece (or at its own Start/Direction).</summary>
        public static AlignmentPiece Place(AlignmentEntityDefinition d, AlignmentPiece before, double station)
        {
            var p = new AlignmentPiece { StartStation = station, Sign = d.Turn == "Left" ? 1 : -1 };
            p.Start = d.Start != null ? new Point2d(d.Start[0], d.Start[1]) : before?.EndPoint ?? Point2d.Origin;
            double dir = d.Direction ?? before?.EndDirection ?? 0;
            switch (d.Type)
            {
                case AlignmentEntityType.Line:
                    p.Kind = AlignmentSubEntityType.Line;
                    if (d.End != null) { var v = new Vector2d(d.End[0] - p.Start.X, d.End[1] - p.Start.Y); p.Length = v.Length; dir = v.Angle; }
                    else p.Length = d.Length;
                    break;
                case AlignmentEntityType.Arc:
                    p.Kind = AlignmentSubEntityType.Arc; p.K0 = p.K1 = 1 / d.Radius;
                    if (d.End != null && d.Length == 0)
                    {
                        var c = new Vector2d(d.End[0] - p.Start.X, d.End[1] - p.Start.Y);
                        double delta = 2 * Math.Asin(Math.Min(1, c.Length / (2 * d.Radius)));
                        p.Length = delta * d.Radius;
                        if (d.Direction == null) dir = c.Angle - p.Sign * delta / 2;
                    }
                    else p.Length = d.Length;
                    break;
                case AlignmentEntityType.Spiral:
                    p.Kind = AlignmentSubEntityType.Spiral;
                    p.K0 = d.RadiusIn == 0 ? 0 : 1 / d.RadiusIn; p.K1 = d.RadiusOut == 0 ? 0 : 1 / d.RadiusOut;
                    p.Length = d.Length != 0 ? d.Length : d.A * d.A * Math.Abs(p.K1 - p.K0);
                    break;
                default: throw new ArgumentException("not a line, arc or spiral: " + d.Type);
            }
            p.Direction0 = Norm(dir);
            return p;
        }
    }

    /// <summary>A Civil alignment: horizontal geometry from entities, stationed from StartingStation.</summary>
    public partial class Alignment : Entity
    {
        [JsonProperty] public double StartingStation { get; set; }
        [JsonProperty] public double StationIndexIncrement { get; set; } = 100;
        [JsonProperty("Entities")] internal List<AlignmentEntityDefinition> definitions = new List<AlignmentEntityDefinition>();
        [JsonProperty("StationEquations")] internal List<StationEquationDefinition> equations = new List<StationEquationDefinition>();

        /// <summary>Creates an alignment in model space (siteless).</summary>
        public static ObjectId Create(Autodesk.Civil.ApplicationServices.CivilDocument doc, string name, ObjectId siteId, string layerName, string styleName, string labelSetName)
        {
            var db = doc.Database;
            var ms = (BlockTableRecord)db.CurrentSpaceId.GetObject(OpenMode.ForWrite);
            // The siteId, styleName and labelSetName arguments are not used here, so the new
            // alignment is always siteless and has no style or label set, unlike Civil 3D, which
            // puts it in the given site and applies the named style and label set.
            return ms.AppendEntity(new Alignment { Name = name, Layer = string.IsNullOrEmpty(layerName) ? "0" : layerName });
        }

        /// <summary>The layout, placed: (top-level definition, its pieces).</summary>
        internal List<(AlignmentEntityDefinition def, List<AlignmentPiece> pieces)> Layout()
        {
            var ret = new List<(AlignmentEntityDefinition, List<AlignmentPiece>)>();
            AlignmentPiece last = null; double sta = StartingStation;
            foreach (var d in definitions)
            {
                var pieces = new List<AlignmentPiece>();
                foreach (var part in d.Parts ?? new List<AlignmentEntityDefinition> { d })
                {
                    last = AlignmentPiece.Place(part, last, sta);
                    sta = last.EndStation;
                    pieces.Add(last);
                }
                ret.Add((d, pieces));
            }
            return ret;
        }
        internal List<AlignmentPiece> Pieces() => Layout().SelectMany(l => l.pieces).ToList();

        public AlignmentEntityCollection Entities => new AlignmentEntityCollection(this);
        public StationEquationCollection StationEquations => new StationEquationCollection(this);
        public double Length => Pieces().Sum(p => p.Length);
        public double EndingStation => StartingStation + Length;

        AlignmentPiece PieceAt(double station)
        {
            var pieces = Pieces();
            if (pieces.Count == 0 || station < StartingStation - 1e-8 || station > pieces.Last().EndStation + 1e-8)
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.OutOfRange, "station " + station + " is not on the alignment");
            return pieces.FirstOrDefault(p => station <= p.EndStation) ?? pieces.Last();
        }

        /// <summary>Easting and northing of the point at a station and offset (right positive).</summary>
        public void PointLocation(double station, double offset, ref double easting, ref double northing)
        {
            double bearing = 0;
            PointLocation(station, offset, 0, ref easting, ref northing, ref bearing);
        }
        public void PointLocation(double station, double offset, double tolerance, ref double easting, ref double northing, ref double bearing)
        {
            var p = PieceAt(station);
            double s = Math.Max(0, Math.Min(p.Length, station - p.StartStation)), t = p.DirectionAt(s);
            var on = p.PointAt(s);
            easting = on.X + offset * Math.Sin(t);
            northing = on.Y - offset * Math.Cos(t);
            bearing = AlignmentPiece.Normalize(t);
        }

        /// <summary>Station and offset (right positive) of the nearest point of the alignment.</summary>
        public void StationOffset(double easting, double northing, ref double station, ref double offset)
        {
            var pt = new Point2d(easting, northing);
            double best = double.MaxValue, bestSta = StartingStation;
            foreach (var p in Pieces())
            {
                int n = Math.Max(8, (int)Math.Min(400, p.Length));
                double step = p.Length / n, loc = 0, ld = double.MaxValue;
                for (int i = 0; i <= n; i++) { double d = p.PointAt(i * step).GetDistanceTo(pt); if (d < ld) { ld = d; loc = i * step; } }
                double lo = Math.Max(0, loc - step), hi = Math.Min(p.Length, loc + step);
                for (int i = 0; i < 60; i++)
                {
                    double m1 = lo + (hi - lo) * 0.382, m2 = lo + (hi - lo) * 0.618;
                    if (p.PointAt(m1).GetDistanceTo(pt) < p.PointAt(m2).GetDistanceTo(pt)) hi = m2; else lo = m1;
                }
                double sm = (lo + hi) / 2, dm = p.PointAt(sm).GetDistanceTo(pt);
                if (dm < best) { best = dm; bestSta = p.StartStation + sm; }
            }
            // A point beyond either end of the alignment gets the station of the nearest end here,
            // and its offset is measured across the direction at that end, unlike Civil 3D, which
            // throws PointNotOnEntityException for such a point.
            station = bestSta;
            double e = 0, nn = 0, b = 0;
            PointLocation(station, 0, 0, ref e, ref nn, ref b);
            // Right of the direction of travel is positive.
            offset = (easting - e) * Math.Sin(b) - (northing - nn) * Math.Cos(b);
        }
        public void StationOffset(double easting, double northing, double tolerance, ref double station, ref double offset) => StationOffset(easting, northing, ref station, ref offset);

        /// <summary>Curve queries as on an AutoCAD curve: distance is measured from the start of the alignment.</summary>
        public Point3d GetPointAtDist(double dist)
        {
            double e = 0, n = 0;
            PointLocation(StartingStation + dist, 0, ref e, ref n);
            return new Point3d(e, n, 0);
        }
        public Point3d StartPoint => GetPointAtDist(0);
        public Point3d EndPoint => GetPointAtDist(Length);
        public Vector3d GetFirstDerivative(double param)
        {
            double e = 0, n = 0, b = 0;
            PointLocation(StartingStation + param, 0, 0, ref e, ref n, ref b);
            return new Vector3d(Math.Cos(b), Math.Sin(b), 0);
        }
        public Vector3d GetFirstDerivative(Point3d point)
        {
            double sta = 0, off = 0;
            StationOffset(point.X, point.Y, ref sta, ref off);
            return GetFirstDerivative(sta - StartingStation);
        }

        protected override IEnumerable<Point3d> ExtentPoints()
        {
            foreach (var p in Pieces())
                for (int i = 0; i <= 16; i++) { var q = p.PointAt(p.Length * i / 16); yield return new Point3d(q.X, q.Y, 0); }
        }
        protected override void DrawGeometry(WorldDraw wd)
        {
            foreach (var p in Pieces())
            {
                int n = p.Kind == AlignmentSubEntityType.Line ? 1 : 16;
                var pts = new Point3dCollection();
                for (int i = 0; i <= n; i++) { var q = p.PointAt(p.Length * i / n); pts.Add(new Point3d(q.X, q.Y, 0)); }
                wd.Geometry.Polyline(pts, Vector3d.ZAxis, IntPtr.Zero);
            }
        }
        public override string Describe() => base.Describe() + " stations " + F(StartingStation) + " to " + F(EndingStation) + ", " + definitions.Count + " entities";
    }

    // ---- Entities (top level) ----

    public class AlignmentEntityCollection : IEnumerable
    {
        readonly Alignment alignment;
        readonly List<AlignmentEntity> items = new List<AlignmentEntity>();
        internal AlignmentEntityCollection(Alignment a)
        {
            alignment = a;
            int id = 1;
            // Entities are listed in layout order here, and each EntityId is its position from 1,
            // given again on every read of Entities. In Civil 3D the index order need not follow
            // the stationing (GetEntityByOrder gives that order), and an entity keeps its
            // EntityId.
            foreach (var (def, pieces) in a.Layout()) items.Add(AlignmentEntity.Make(def, pieces, id++));
        }
        public int Count => items.Count;
        public AlignmentEntity this[int index] => items[index];
        public AlignmentEntity EntityAtId(int id) => items.First(e => e.EntityId == id);
        public IEnumerator GetEnumerator() => items.GetEnumerator();

        /// <summary>Appends an element or group given in the stand-in's own shape (see AlignmentEntityDefinition).</summary>
        public AlignmentEntity Add(AlignmentEntityDefinition definition)
        {
            alignment.definitions.Add(definition);
            return new AlignmentEntityCollection(alignment).items.Last();
        }
    }

    public abstract class AlignmentEntity
    {
        internal List<AlignmentPiece> pieces;
        public int EntityId { get; internal set; }
        public AlignmentEntityType EntityType { get; internal set; }
        public AlignmentSubEntity this[int index] => AlignmentSubEntity.Make(pieces[index]);

        internal static AlignmentEntity Make(AlignmentEntityDefinition def, List<AlignmentPiece> pieces, int id)
        {
            AlignmentEntity e;
            switch (def.Type)
            {
                case AlignmentEntityType.Line: e = new AlignmentLine(); break;
                case AlignmentEntityType.Arc: e = new AlignmentArc(); break;
                case AlignmentEntityType.Spiral: e = new AlignmentSpiral(); break;
                case AlignmentEntityType.SpiralCurveSpiral: case AlignmentEntityType.SpiralCurve: case AlignmentEntityType.CurveSpiral: e = new AlignmentSCS(); break;
                case AlignmentEntityType.SpiralSpiralCurveSpiralSpiral: case AlignmentEntityType.SpiralSpiralCurve: case AlignmentEntityType.CurveSpiralSpiral: e = new AlignmentSSCSS(); break;
                case AlignmentEntityType.SpiralLineSpiral: case AlignmentEntityType.SpiralLine: case AlignmentEntityType.LineSpiral: case AlignmentEntityType.SpiralSpiral: e = new AlignmentSTS(); break;
                case AlignmentEntityType.CurveLineCurve: e = new AlignmentCLC(); break;
                case AlignmentEntityType.CurveReverseCurve: e = new AlignmentCRC(); break;
                case AlignmentEntityType.CurveCurveReverseCurve: e = new AlignmentCCRC(); break;
                case AlignmentEntityType.SpiralCurveSpiralCurveSpiral: e = new AlignmentSCSCS(); break;
                case AlignmentEntityType.SpiralCurveSpiralSpiralCurveSpiral: e = new AlignmentSCSSCS(); break;
                default: e = new AlignmentMultipleSegments(); break;
            }
            e.pieces = pieces; e.EntityId = id; e.EntityType = def.Type;
            return e;
        }
    }

    public abstract class AlignmentCurve : AlignmentEntity
    {
        internal AlignmentPiece First => pieces[0];
        internal AlignmentPiece Last => pieces[pieces.Count - 1];
        public double StartStation => First.StartStation;
        public double EndStation => Last.EndStation;
        public Point2d StartPoint => First.Start;
        public Point2d EndPoint => Last.EndPoint;
        public double Length => pieces.Sum(p => p.Length);
    }

    public class AlignmentLine : AlignmentCurve
    {
        public double Direction => First.Direction0;
    }
    public class AlignmentArc : AlignmentCurve
    {
        public double Radius => First.RadiusIn;
        public bool Clockwise => First.Sign < 0;
        public Point2d CenterPoint => First.Center;
        public double StartDirection => First.Direction0;
        public double EndDirection => AlignmentPiece.Normalize(First.EndDirection);
        public double Delta => First.Length * First.K0;
    }
    public class AlignmentSpiral : AlignmentCurve
    {
        public double RadiusIn => First.RadiusIn;
        public double RadiusOut => First.RadiusOut;
        public double A => First.A;
        public SpiralDirectionType Direction => First.Sign > 0 ? SpiralDirectionType.DirectionLeft : SpiralDirectionType.DirectionRight;
        public double StartDirection => First.Direction0;
        public double EndDirection => AlignmentPiece.Normalize(First.EndDirection);
    }

    /// <summary>A group: its pieces as sub-entities; a part the group does not hold throws, as in the host.</summary>
    public abstract class AlignmentCurveGroup : AlignmentCurve
    {
        internal AlignmentSubEntity Part(AlignmentSubEntityType kind, int nth, bool afterMiddle, AlignmentSubEntityType middle)
        {
            int m = pieces.FindIndex(p => p.Kind == middle);
            var candidates = pieces.Select((p, i) => (p, i)).Where(x => x.p.Kind == kind && (m < 0 || kind == middle || (afterMiddle ? x.i > m : x.i < m))).ToList();
            if (m < 0 && kind != middle) candidates = candidates.Skip(afterMiddle ? 1 : 0).Take(1).ToList(); // SS: first spiral in, second out
            if (nth >= candidates.Count) throw new InvalidOperationException("the " + EntityType + " group has no such sub-entity");
            return AlignmentSubEntity.Make(candidates[nth].p);
        }
    }
    public class AlignmentSCS : AlignmentCurveGroup
    {
        public AlignmentSubEntitySpiral SpiralIn => (AlignmentSubEntitySpiral)Part(AlignmentSubEntityType.Spiral, 0, false, AlignmentSubEntityType.Arc);
        public AlignmentSubEntityArc Arc => (AlignmentSubEntityArc)Part(AlignmentSubEntityType.Arc, 0, false, AlignmentSubEntityType.Arc);
        public AlignmentSubEntitySpiral SpiralOut => (AlignmentSubEntitySpiral)Part(AlignmentSubEntityType.Spiral, 0, true, AlignmentSubEntityType.Arc);
    }
    public class AlignmentSSCSS : AlignmentCurveGroup
    {
        public AlignmentSubEntitySpiral Spiral1 => (AlignmentSubEntitySpiral)Part(AlignmentSubEntityType.Spiral, 0, false, AlignmentSubEntityType.Arc);
        public AlignmentSubEntitySpiral Spiral2 => (AlignmentSubEntitySpiral)Part(AlignmentSubEntityType.Spiral, 1, false, AlignmentSubEntityType.Arc);
        public AlignmentSubEntityArc Arc => (AlignmentSubEntityArc)Part(AlignmentSubEntityType.Arc, 0, false, AlignmentSubEntityType.Arc);
        public AlignmentSubEntitySpiral Spiral3 => (AlignmentSubEntitySpiral)Part(AlignmentSubEntityType.Spiral, 0, true, AlignmentSubEntityType.Arc);
        public AlignmentSubEntitySpiral Spiral4 => (AlignmentSubEntitySpiral)Part(AlignmentSubEntityType.Spiral, 1, true, AlignmentSubEntityType.Arc);
    }
    public class AlignmentSTS : AlignmentCurveGroup
    {
        public AlignmentSubEntitySpiral SpiralIn => (AlignmentSubEntitySpiral)Part(AlignmentSubEntityType.Spiral, 0, false, AlignmentSubEntityType.Line);
        public AlignmentSubEntityLine Tangent => (AlignmentSubEntityLine)Part(AlignmentSubEntityType.Line, 0, false, AlignmentSubEntityType.Line);
        public AlignmentSubEntitySpiral SpiralOut => (AlignmentSubEntitySpiral)Part(AlignmentSubEntityType.Spiral, 0, true, AlignmentSubEntityType.Line);
    }
    public class AlignmentCLC : AlignmentCurveGroup { }
    public class AlignmentCRC : AlignmentCurveGroup { }
    public class AlignmentCCRC : AlignmentCurveGroup { }
    public class AlignmentSCSCS : AlignmentCurveGroup { }
    public class AlignmentSCSSCS : AlignmentCurveGroup { }
    public class AlignmentMultipleSegments : AlignmentCurveGroup { }

    // ---- Sub-entities (the pieces of an entity) ----

    public abstract class AlignmentSubEntity
    {
        internal AlignmentPiece piece;
        public double StartStation => piece.StartStation;
        public double EndStation => piece.EndStation;
        public Point2d StartPoint => piece.Start;
        public Point2d EndPoint => piece.EndPoint;
        public double Length => piece.Length;
        internal static AlignmentSubEntity Make(AlignmentPiece p)
        {
            AlignmentSubEntity s = p.Kind == AlignmentSubEntityType.Line ? new AlignmentSubEntityLine() : p.Kind == AlignmentSubEntityType.Arc ? (AlignmentSubEntity)new AlignmentSubEntityArc() : new AlignmentSubEntitySpiral();
            s.piece = p;
            return s;
        }
    }
    public class AlignmentSubEntityLine : AlignmentSubEntity
    {
        public double Direction => piece.Direction0;
    }
    public class AlignmentSubEntityArc : AlignmentSubEntity
    {
        public double Radius => piece.RadiusIn;
        public bool Clockwise => piece.Sign < 0;
        public Point2d CenterPoint => piece.Center;
        public double StartDirection => piece.Direction0;
        public double EndDirection => AlignmentPiece.Normalize(piece.EndDirection);
        public double Delta => piece.Length * piece.K0;
    }
    public class AlignmentSubEntitySpiral : AlignmentSubEntity
    {
        public double RadiusIn => piece.RadiusIn;
        public double RadiusOut => piece.RadiusOut;
        public double A => piece.A;
        public SpiralDirectionType Direction => piece.Sign > 0 ? SpiralDirectionType.DirectionLeft : SpiralDirectionType.DirectionRight;
        public double StartDirection => piece.Direction0;
        public double EndDirection => AlignmentPiece.Normalize(piece.EndDirection);
    }

    /// <summary>A station of the alignment with its point and kind.</summary>
    public class Station
    {
        public Station(double rawStation, Point3d location, AlignmentGeometryPointStationType type) { RawStation = rawStation; Location = location; GeometryStationType = type; }
        public double RawStation { get; }
        public Point3d Location { get; }
        public AlignmentGeometryPointStationType GeometryStationType { get; }
    }

    // ---- Station equations ----

    /// <summary>A station equation as the drawing file holds it: at raw station RawStationBack the
    /// stationing continues with StationAhead.</summary>
    public class StationEquationDefinition
    {
        public double RawStationBack;
        public double StationAhead;
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public StationEquationType EquationType = StationEquationType.Increasing;
    }

    public class StationEquation
    {
        public double RawStationBack { get; internal set; }
        /// <summary>The station shown just before the equation, through the equations before it.</summary>
        public double StationBack { get; internal set; }
        public double StationAhead { get; internal set; }
        public StationEquationType EquationType { get; internal set; }
    }

    /// <summary>The alignment's station equations in ascending raw station.</summary>
    public class StationEquationCollection : IEnumerable<StationEquation>
    {
        readonly Alignment alignment;
        readonly List<StationEquation> items = new List<StationEquation>();
        internal StationEquationCollection(Alignment a)
        {
            alignment = a;
            double raw = a.StartingStation, shown = a.StartingStation; int dir = 1;
            foreach (var d in a.equations.OrderBy(x => x.RawStationBack))
            {
                double back = shown + dir * (d.RawStationBack - raw);
                items.Add(new StationEquation { RawStationBack = d.RawStationBack, StationBack = back, StationAhead = d.StationAhead, EquationType = d.EquationType });
                raw = d.RawStationBack; shown = d.StationAhead; dir = d.EquationType == StationEquationType.Decreasing ? -1 : 1;
            }
        }
        public int Count => items.Count;
        public StationEquation this[int index] => items[index];
        public StationEquation Add(double rawStationBack, double stationAhead, StationEquationType equationType)
        {
            alignment.equations.Add(new StationEquationDefinition { RawStationBack = rawStationBack, StationAhead = stationAhead, EquationType = equationType });
            return new StationEquationCollection(alignment).items.First(e => e.RawStationBack == rawStationBack);
        }
        public void RemoveAt(int index) => alignment.equations.Remove(alignment.equations.OrderBy(x => x.RawStationBack).ElementAt(index));
        public IEnumerator<StationEquation> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
    }
}
