// Stand-in for Civil 3D's profile views (AeccDbMgd Autodesk.Civil.DatabaseServices.ProfileView, its band
// set and band items) and their ActiveX side (IAeccProfileView, IAeccProfileViewBandSet, overrides).
// The view keeps its alignment, origin (lower left of the graph, at StationStart and ElevationMin), raw
// station range, elevation range, vertical exaggeration, style and bottom bands in the drawing file. Its
// own graphics are the graph frame; the station↔XY mapping is computed from the same data.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AECC.Interop.Land;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Newtonsoft.Json;

namespace Autodesk.Civil.DatabaseServices
{
    /// <summary>A band of the view: its style and the one or two profiles it reads.</summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class ProfileViewBandItem : AeccProfileViewBandSetItem
    {
        [JsonProperty] public ObjectId BandStyleId { get; set; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public ObjectId Profile1Id { get; set; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public ObjectId Profile2Id { get; set; }
        static T Open<T>(ObjectId id) where T : class => id.IsValid ? id.GetObject(OpenMode.ForRead) as T : null;
        IAeccBandStyle IAeccProfileViewBandSetItem.BandStyle => Open<IAeccBandStyle>(BandStyleId);
        IAeccProfile IAeccProfileViewBandSetItem.Profile1 => Open<IAeccProfile>(Profile1Id);
        IAeccProfile IAeccProfileViewBandSetItem.Profile2 => Open<IAeccProfile>(Profile2Id);
    }

    public class ProfileViewBandItemCollection : IEnumerable<ProfileViewBandItem>
    {
        readonly List<ProfileViewBandItem> items;
        internal ProfileViewBandItemCollection(List<ProfileViewBandItem> items) { this.items = items; }
        public int Count => items.Count;
        public ProfileViewBandItem this[int index] => items[index];
        public IEnumerator<ProfileViewBandItem> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
    }

    public class ProfileViewBandSet
    {
        readonly ProfileView view;
        internal ProfileViewBandSet(ProfileView v) { view = v; }
        public ProfileViewBandItemCollection GetBottomBandItems() => new ProfileViewBandItemCollection(view.BottomBands);
    }

    public class ProfileView : Entity, IAeccProfileView
    {
        [JsonProperty] public ObjectId AlignmentId { get; set; }
        [JsonProperty] public Point3d Location { get; set; }
        /// <summary>Raw stations of the graph's left and right ends.</summary>
        [JsonProperty] public double StationStart { get; set; }
        [JsonProperty] public double StationEnd { get; set; }
        [JsonProperty] public double ElevationMin { get; set; }
        [JsonProperty] public double ElevationMax { get; set; }
        /// <summary>Vertical exaggeration of the graph.</summary>
        [JsonProperty] public double VerticalScale { get; set; } = 10;
        [JsonProperty] public List<ProfileViewBandItem> BottomBands { get; set; } = new List<ProfileViewBandItem>();

        public ProfileViewBandSet Bands => new ProfileViewBandSet(this);
        Alignment Alignment => AlignmentId.IsValid ? AlignmentId.GetObject(OpenMode.ForRead) as Alignment : null;

        /// <summary>The drawing point of a raw station and an elevation.</summary>
        public Point3d PointAt(double station, double elevation) =>
            new Point3d(Location.X + (station - StationStart), Location.Y + (elevation - ElevationMin) * VerticalScale, Location.Z);

        protected override IEnumerable<Point3d> ExtentPoints() { yield return Location; yield return PointAt(StationEnd, ElevationMax); }
        protected override void DrawGeometry(WorldDraw wd)
        {
            Point3d a = Location, c = PointAt(StationEnd, ElevationMax), b = new Point3d(c.X, a.Y, a.Z), d = new Point3d(a.X, c.Y, a.Z);
            wd.Geometry.WorldLine(a, b); wd.Geometry.WorldLine(b, c); wd.Geometry.WorldLine(c, d); wd.Geometry.WorldLine(d, a);
        }
        public override string Describe() => base.Describe() + " at (" + F(Location.X) + "," + F(Location.Y) + ") stations " + F(StationStart) + " to " + F(StationEnd) + ", elevations " + F(ElevationMin) + " to " + F(ElevationMax) + ", " + BottomBands.Count + " bottom bands";

        // ---- ActiveX side -------------------------------------------------------------------------
        string Autodesk.AECC.Interop.Base.IAeccBaseObject.Handle => Handle.ToString();
        AeccAlignment IAeccProfileView.Parent => Alignment == null ? null : new AeccAlignment(Alignment);
        /// <summary>The ActiveX station range is in shown stations (through the alignment's equations).</summary>
        double IAeccProfileView.StationStart => Alignment == null ? StationStart : AeccAlignment.ShownStation(Alignment, StationStart);
        double IAeccProfileView.StationEnd => Alignment == null ? StationEnd : AeccAlignment.ShownStation(Alignment, StationEnd);
        IAeccProfileViewBandSet IAeccProfileView.BandSet => new BandSetView(this);
        IAeccProfileOverrides IAeccProfileView.Overrides => new OverridesView(this);
        IAeccProfileViewStyle IAeccProfileView.Style => StyleId.IsValid ? StyleId.GetObject(OpenMode.ForRead) as IAeccProfileViewStyle : null;
        /// <summary>Takes a raw station.</summary>
        public void FindXYAtStationAndElevation(double station, double elevation, out double x, out double y, out object reserved)
        {
            var p = PointAt(station, elevation); x = p.X; y = p.Y; reserved = null;
        }
        public void Update() { }

        class BandSetView : IAeccProfileViewBandSet
        {
            readonly ProfileView v;
            public BandSetView(ProfileView v) { this.v = v; }
            public int Count => v.BottomBands.Count;
            public AeccProfileViewBandSetItem Item(int index) => v.BottomBands[index];
            public IEnumerator GetEnumerator() => v.BottomBands.GetEnumerator();
        }

        /// <summary>Every profile of the view's alignment is drawn in it; a profile's curve label styles are
        /// those its CrestLabelStyles / SagLabelStyles name.</summary>
        class OverridesView : IAeccProfileOverrides
        {
            readonly List<Profile> profiles;
            public OverridesView(ProfileView v) { profiles = v.Database.AllObjects.OfType<Profile>().Where(p => !p.IsErased && p.AlignmentId == v.AlignmentId).ToList(); }
            public int Count => profiles.Count;
            public IAeccProfileOverride Item(int index) => new Override(profiles[index]);
            public IEnumerator GetEnumerator() { for (int i = 0; i < Count; i++) yield return Item(i); }
        }
        class Override : IAeccProfileOverride, AeccProfileLabelSet
        {
            readonly Profile p;
            public Override(Profile p) { this.p = p; }
            public IAeccProfile Profile => p;
            public bool Draw => p.Visible;
            public AeccProfileLabelSet LabelSet => this;
            public IAeccLabelSet CrestCurvesLabelSet => new Labels(p.CrestLabelStyles);
            public IAeccLabelSet SagCurvesLabelSet => new Labels(p.SagLabelStyles);
        }
        class Labels : IAeccLabelSet
        {
            readonly List<string> names;
            public Labels(List<string> names) { this.names = names ?? new List<string>(); }
            public int Count => names.Count;
            public IAeccLabelSetItem Item(int index) => new LabelItem(names[index]);
        }
        class LabelItem : IAeccLabelSetItem, AeccLabelStyle
        {
            public LabelItem(string name) { Name = name; }
            public string Name { get; }
            public AeccLabelStyle Style => this;
            public IAeccLabelStyleTextComponents TextComponents => null;
        }
    }

    public partial class Profile
    {
        /// <summary>Names of the crest and sag curve label styles of the profile's label set.</summary>
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public List<string> CrestLabelStyles { get; set; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public List<string> SagLabelStyles { get; set; }
    }
}
