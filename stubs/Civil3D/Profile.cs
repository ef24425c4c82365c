// Stand-in for Civil 3D's profiles (AeccDbMgd Autodesk.Civil.DatabaseServices.Profile, its PVIs and
// vertical curves) and their ActiveX side (IAeccProfile, IAeccProfilePVI and the curve interfaces).
// A profile keeps its PVIs (raw station, elevation, curve) in the drawing file; grades, curve ends and
// ElevationAt are computed from them: tangents between PVIs, symmetric parabolas, circular arcs and
// asymmetric parabolas centred on their PVI.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AECC.Interop.Land;
using Autodesk.AutoCAD.DatabaseServices;
using Newtonsoft.Json;

namespace Autodesk.Civil.DatabaseServices
{
    public enum ProfileType { EG = 0, FG = 1 }
    public enum VerticalCurveType { None = 0, Parabola = 1, Circular = 2, Asymmetric = 3 }

    /// <summary>A PVI as the drawing file holds it. Curve: None, Parabola (CurveLength), Circular (Radius),
    /// Asymmetric (Length1 before and Length2 after the PVI).</summary>
    [JsonObject(MemberSerialization.OptIn)]
    public partial class ProfilePVI
    {
        [JsonProperty] public double Station { get; set; }
        [JsonProperty] public double Elevation { get; set; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public VerticalCurveType Curve { get; set; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public double CurveLength { get; set; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public double Radius { get; set; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public double Length1 { get; set; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public double Length2 { get; set; }
    }

    public partial class Profile : Entity, AeccProfile
    {
        [JsonProperty] public ObjectId AlignmentId { get; set; }
        [JsonProperty] public ProfileType ProfileType { get; set; }
        [JsonProperty("PVIs")] public List<ProfilePVI> PVIList { get; set; } = new List<ProfilePVI>();

        List<ProfilePVI> Sorted => PVIList.OrderBy(p => p.Station).ToList();
        public double StartingStation => PVIList.Count == 0 ? 0 : PVIList.Min(p => p.Station);
        public double EndingStation => PVIList.Count == 0 ? 0 : PVIList.Max(p => p.Station);

        /// <summary>Grade of the tangent ending at PVI i (i ≥ 1) and of the one leaving it.</summary>
        internal double GradeIn(int i) { var s = Sorted; return i <= 0 ? (s.Count > 1 ? Grade(s[0], s[1]) : 0) : Grade(s[i - 1], s[i]); }
        internal double GradeOut(int i) { var s = Sorted; return i >= s.Count - 1 ? (s.Count > 1 ? Grade(s[s.Count - 2], s[s.Count - 1]) : 0) : Grade(s[i], s[i + 1]); }
        static double Grade(ProfilePVI a, ProfilePVI b) => (b.Elevation - a.Elevation) / (b.Station - a.Station);

        /// <summary>The curve at PVI i: its begin and end stations (no curve: both at the PVI).</summary>
        internal void CurveEnds(int i, out double begin, out double end)
        {
            var p = Sorted[i]; double g1 = GradeIn(i), g2 = GradeOut(i);
            switch (i == 0 || i == Sorted.Count - 1 ? VerticalCurveType.None : p.Curve)
            {
                case VerticalCurveType.Parabola: begin = p.Station - p.CurveLength / 2; end = p.Station + p.CurveLength / 2; return;
                case VerticalCurveType.Asymmetric: begin = p.Station - p.Length1; end = p.Station + p.Length2; return;
                case VerticalCurveType.Circular:
                    // Tangent length T = R·tan(Δθ/2) along each grade line, its horizontal part before and after the PVI.
                    double a1 = Math.Atan(g1), a2 = Math.Atan(g2), t = p.Radius * Math.Tan(Math.Abs(a2 - a1) / 2);
                    begin = p.Station - t * Math.Cos(a1); end = p.Station + t * Math.Cos(a2); return;
                default: begin = end = p.Station; return;
            }
        }

        /// <summary>Elevation on the profile at a raw station: the tangents, or the vertical curve there.</summary>
        public double ElevationAt(double station)
        {
            var s = Sorted;
            if (s.Count == 0) throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidInput, "profile has no PVIs");
            if (station < s[0].Station - 1e-6 || station > s[s.Count - 1].Station + 1e-6)
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidInput, "station outside the profile");
            for (int i = 1; i < s.Count - 1; i++)
            {
                CurveEnds(i, out double b, out double e);
                if (e - b < 1e-9 || station < b || station > e) continue;
                var p = s[i]; double g1 = GradeIn(i), g2 = GradeOut(i);
                double yb = p.Elevation - g1 * (p.Station - b);
                switch (p.Curve)
                {
                    case VerticalCurveType.Parabola:
                        { double x = station - b, l = e - b; return yb + g1 * x + (g2 - g1) * x * x / (2 * l); }
                    case VerticalCurveType.Asymmetric:
                        {
                            double l1 = p.Length1, l2 = p.Length2, ofs = (g2 - g1) * l1 * l2 / (2 * (l1 + l2));
                            if (station <= p.Station) { double x = station - b; return yb + g1 * x + ofs * (x / l1) * (x / l1); }
                            double xr = e - station; return p.Elevation + g2 * (station - p.Station) + ofs * (xr / l2) * (xr / l2);
                        }
                    case VerticalCurveType.Circular:
                        {
                            // Centre on the normal of the first grade at the begin point, on the side the grade turns to.
                            double a1 = Math.Atan(g1), sign = g2 > g1 ? 1 : -1, r = p.Radius;
                            double cx = b - sign * r * Math.Sin(a1), cy = yb + sign * r * Math.Cos(a1), dx = station - cx;
                            return cy - sign * Math.Sqrt(Math.Max(0, r * r - dx * dx));
                        }
                }
            }
            for (int i = 0; i < s.Count - 1; i++)
                if (station <= s[i + 1].Station + 1e-9) return s[i].Elevation + Grade(s[i], s[i + 1]) * (station - s[i].Station);
            return s[s.Count - 1].Elevation;
        }

        /// <summary>A profile has no graphics of its own in plan (profile views draw it).</summary>
        protected override IEnumerable<Autodesk.AutoCAD.Geometry.Point3d> ExtentPoints() { yield break; }
        public override string Describe() => base.Describe() + " " + ProfileType + " stations " + F(StartingStation) + " to " + F(EndingStation) + ", " + PVIList.Count + " PVIs";

        // ---- ActiveX side -------------------------------------------------------------------------
        string Autodesk.AECC.Interop.Base.IAeccBaseObject.Handle => Handle.ToString();
        AeccProfileType IAeccProfile.Type => ProfileType == ProfileType.EG ? AeccProfileType.aeccExistingGround : AeccProfileType.aeccFinishedGround;
        bool IAeccProfile.Visible => Visible;
        IAeccProfilePVIs IAeccProfile.PVIs => new PVIItems(this);
        IAeccProfileStyle IAeccProfile.Style => StyleId.IsValid ? StyleId.GetObject(OpenMode.ForRead) as IAeccProfileStyle : null;

        class PVIItems : IAeccProfilePVIs
        {
            readonly Profile p;
            public PVIItems(Profile p) { this.p = p; }
            public int Count => p.PVIList.Count;
            public IAeccProfilePVI Item(int index)
            {
                var s = p.Sorted; bool inner = index > 0 && index < s.Count - 1;
                return inner && s[index].Curve != VerticalCurveType.None ? new PVICurve(p, index) : new PVI(p, index);
            }
            public IEnumerator GetEnumerator() { for (int i = 0; i < Count; i++) yield return Item(i); }
        }
        class PVI : IAeccProfilePVI
        {
            protected readonly Profile p; protected readonly int i;
            public PVI(Profile p, int i) { this.p = p; this.i = i; }
            protected ProfilePVI Data => p.Sorted[i];
            public double Station => Data.Station;
            public double Elevation => Data.Elevation;
            public double GradeIn => p.GradeIn(i);
            public double GradeOut => p.GradeOut(i);
        }
        class PVICurve : PVI, IAeccProfilePVICurveParabolic, IAeccProfilePVICurveCircular, IAeccProfilePVICurveAsymmetric
        {
            public PVICurve(Profile p, int i) : base(p, i) { }
            public AeccProfilePVICurveType EntityType => Data.Curve == VerticalCurveType.Parabola ? AeccProfilePVICurveType.aeccParabola
                : Data.Curve == VerticalCurveType.Circular ? AeccProfilePVICurveType.aeccProfileArc : AeccProfilePVICurveType.aeccAsymmetric;
            public double BeginStation { get { p.CurveEnds(i, out double b, out _); return b; } }
            public double EndStation { get { p.CurveEnds(i, out _, out double e); return e; } }
            public double BeginElevation => p.ElevationAt(BeginStation);
            public double EndElevation => p.ElevationAt(EndStation);
            /// <summary>Circular: the radius; parabola: the radius of curvature L/|g2−g1|.</summary>
            public double Radius => Data.Curve == VerticalCurveType.Circular ? Data.Radius : (EndStation - BeginStation) / Math.Abs(GradeOut - GradeIn);
            public double VerticalLength1 => Data.Length1;
        }
    }
}
