// Stand-in for the Civil 3D ActiveX document side of alignments, profiles and profile views
// (Autodesk.AECC.Interop.UiLand AeccDocument / Land AeccDatabase: AlignmentsSiteless, Sites, settings,
// ProfileViewBandStyles) and for the ActiveX alignment (AeccAlignment, IAeccAlignment: station equations,
// entities, profiles, profile views, label set, GetStations). Each object is a view over the stand-in's
// drawing objects (Alignment, Profile, ProfileView, Site, the styles); nothing is copied.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AECC.Interop.Land;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.DatabaseServices.Styles;
using CivilAlignment = Autodesk.Civil.DatabaseServices.Alignment;

namespace Autodesk.AECC.Interop.Land
{
    public partial interface IAeccDatabase
    {
        IAeccSettingsRoot Settings { get; }
        AeccSites Sites { get; }
    }
    public interface AeccDatabase : IAeccDatabase { }

    /// <summary>A site (the stand-in's Site object); alignments of the stand-in are all siteless.</summary>
    public class AeccSite : IAeccSite
    {
        readonly Site site;
        public AeccSite() { }
        public AeccSite(Site s) { site = s; }
        public string Handle => site?.Handle.ToString() ?? "";
        public string Name => site?.Name ?? "";
        /// <summary>
        /// Always returns an empty collection in this stub, unlike Civil 3D, where a site's
        /// Alignments holds the alignments placed in that site.
        /// </summary>
        public AeccAlignments Alignments => new AlignmentList(new List<CivilAlignment>());
    }

    class SiteList : AeccSites
    {
        readonly List<Site> items;
        public SiteList(Database db) { items = db.AllObjects.OfType<Site>().Where(s => !s.IsErased).ToList(); }
        public int Count => items.Count;
        public AeccSite Item(object index) => new AeccSite(index is string n ? items.First(s => s.Name == n) : items[Convert.ToInt32(index)]);
        public IEnumerator GetEnumerator() { for (int i = 0; i < Count; i++) yield return Item(i); }
    }

    class AlignmentList : AeccAlignmentsSiteless
    {
        readonly List<CivilAlignment> items;
        public AlignmentList(List<CivilAlignment> items) { this.items = items; }
        public int Count => items.Count;
        public AeccAlignment Item(object index) => new AeccAlignment(index is string n ? items.First(a => a.Name == n) : items[Convert.ToInt32(index)]);
        public IEnumerator GetEnumerator() { for (int i = 0; i < Count; i++) yield return Item(i); }
    }

    /// <summary>The drawing scale of the Civil drawing settings: the drawing file's header value
    /// "DrawingScale" (1000, a 1:1000 drawing, when the drawing sets none).</summary>
    partial class DrawingSettingsView : IAeccSettingsRoot, IAeccSettingsDrawing, IAeccSettingsUnitZone
    {
        readonly Database db;
        public DrawingSettingsView(Database db) { this.db = db; }
        public IAeccSettingsDrawing DrawingSettings => this;
        public IAeccSettingsUnitZone UnitZoneSettings => this;
        public double DrawingScale => db.ExtraHeader.TryGetValue("DrawingScale", out var v) ? (double)v : 1000;
    }

    /// <summary>The ActiveX alignment over the stand-in's Alignment. Entity, PVI and station values are raw
    /// stations; station equations convert them to the stations shown.</summary>
    public class AeccAlignment : IAeccAlignment
    {
        readonly CivilAlignment a;
        public AeccAlignment() { }
        public AeccAlignment(CivilAlignment a) { this.a = a; }
        public string Handle => a.Handle.ToString();
        public string Name => a.Name;
        public double StartingStation => a.StartingStation;
        public double EndingStation => a.EndingStation;
        public IAeccStationEquations StationEquations => new Equations(a);
        public IAeccAlignmentEntities Entities => new EntityList(a);
        public AeccProfiles Profiles => new ProfileList(a);
        public AeccProfileViews ProfileViews => new ProfileViewList(a);
        public AeccAlignmentLabelSet LabelSet => a.LabelSetStyleId.IsValid ? a.LabelSetStyleId.GetObject(OpenMode.ForRead) as AlignmentLabelSetStyle : new AlignmentLabelSetStyle();

        /// <summary>The station shown at a raw station (through the last equation at or before it).</summary>
        public static double ShownStation(CivilAlignment a, double raw)
        {
            var eq = a.StationEquations.Where(e => e.RawStationBack <= raw + 1e-9).LastOrDefault();
            if (eq == null) return raw;
            return eq.StationAhead + (eq.EquationType == Autodesk.Civil.StationEquationType.Decreasing ? -1 : 1) * (raw - eq.RawStationBack);
        }

        /// <summary>Start, end, geometry points and equations, plus the raw stations whose shown station is a
        /// multiple of the major / minor interval, in raw station order.</summary>
        public IAeccAlignmentStations GetStations(AeccStationType type, double majorInterval, double minorInterval)
        {
            var list = new List<StationItem>();
            void Add(double s, AeccStationType t) { if (!list.Any(x => Math.Abs(x.Station - s) < 1e-6)) list.Add(new StationItem(s, t)); }
            var eqs = a.StationEquations.ToList();
            var bounds = new List<double> { a.StartingStation };
            bounds.AddRange(eqs.Select(e => e.RawStationBack)); bounds.Add(a.EndingStation);
            if (type == AeccStationType.aeccAll || type == AeccStationType.aeccEquation) foreach (var e in eqs) Add(e.RawStationBack, AeccStationType.aeccEquation);
            if (type == AeccStationType.aeccAll)
            {
                Add(a.StartingStation, AeccStationType.aeccGeometryPoint);
                foreach (AlignmentEntity e in a.Entities) { var c = (AlignmentCurve)e; Add(c.StartStation, AeccStationType.aeccGeometryPoint); Add(c.EndStation, AeccStationType.aeccGeometryPoint); }
            }
            foreach (var (interval, t) in new[] { (majorInterval, AeccStationType.aeccMajor), (minorInterval, AeccStationType.aeccMinor) })
            {
                if (interval <= 0 || (type != AeccStationType.aeccAll && type != t)) continue;
                for (int k = 0; k + 1 < bounds.Count; k++)
                {
                    double r0 = bounds[k], r1 = bounds[k + 1], s0 = k == 0 ? r0 : eqs[k - 1].StationAhead;
                    int dir = k > 0 && eqs[k - 1].EquationType == Autodesk.Civil.StationEquationType.Decreasing ? -1 : 1;
                    double first = dir > 0 ? Math.Ceiling(s0 / interval - 1e-9) * interval : Math.Floor(s0 / interval + 1e-9) * interval;
                    for (double s = first; ; s += dir * interval)
                    {
                        double raw = r0 + Math.Abs(s - s0);
                        if (raw > r1 + 1e-9) break;
                        if (t == AeccStationType.aeccMinor && Math.Abs(Math.IEEERemainder(s, majorInterval)) < 1e-6) continue;
                        Add(raw, t);
                    }
                }
            }
            return new Stations(list.OrderBy(x => x.Station).ToList());
        }

        class StationItem : AeccAlignmentStation
        {
            public StationItem(double s, AeccStationType t) { this.Station = s; Type = t; }
            public double Station { get; }
            public AeccStationType Type { get; }
        }
        class Stations : IAeccAlignmentStations
        {
            readonly List<StationItem> items;
            public Stations(List<StationItem> items) { this.items = items; }
            public int Count => items.Count;
            public AeccAlignmentStation Item(int index) => items[index];
            public IEnumerator GetEnumerator() => items.GetEnumerator();
        }
        class Equation : AeccStationEquation
        {
            readonly StationEquation e;
            public Equation(StationEquation e) { this.e = e; }
            public AeccStationEquationType Type => e.EquationType == Autodesk.Civil.StationEquationType.Decreasing ? AeccStationEquationType.aeccDecreasing : AeccStationEquationType.aeccIncreasing;
            public double StationBack => e.StationBack;
            public double StationAhead => e.StationAhead;
            public double RawStationBack => e.RawStationBack;
        }
        class Equations : IAeccStationEquations
        {
            readonly List<StationEquation> items;
            public Equations(CivilAlignment a) { items = a.StationEquations.ToList(); }
            public int Count => items.Count;
            public AeccStationEquation Item(int index) => new Equation(items[index]);
            public IEnumerator GetEnumerator() { for (int i = 0; i < Count; i++) yield return Item(i); }
        }
        class ProfileList : AeccProfiles
        {
            readonly List<Profile> items;
            public ProfileList(CivilAlignment a) { items = a.Database.AllObjects.OfType<Profile>().Where(p => !p.IsErased && p.AlignmentId == a.ObjectId).ToList(); }
            public int Count => items.Count;
            public AeccProfile Item(object index) => index is string n ? items.First(p => p.Name == n) : items[Convert.ToInt32(index)];
            public IEnumerator GetEnumerator() => items.GetEnumerator();
        }
        class ProfileViewList : AeccProfileViews
        {
            readonly List<ProfileView> items;
            public ProfileViewList(CivilAlignment a) { items = a.Database.AllObjects.OfType<ProfileView>().Where(p => !p.IsErased && p.AlignmentId == a.ObjectId).ToList(); }
            public int Count => items.Count;
            public IAeccProfileView Item(object index) => index is string n ? items.First(p => p.Name == n) : items[Convert.ToInt32(index)];
            public IEnumerator GetEnumerator() => items.GetEnumerator();
        }

        // ---- entities ---------------------------------------------------------------------------------
        class EntityList : IAeccAlignmentEntities
        {
            readonly AlignmentEntityCollection items;
            public EntityList(CivilAlignment a) { items = a.Entities; }
            public int Count => items.Count;
            public IAeccAlignmentEntity Item(int index) => Wrap(items[index]);
            public IAeccAlignmentEntity EntityAtId(int id) => Wrap(items.EntityAtId(id));
            public IEnumerator GetEnumerator() { for (int i = 0; i < Count; i++) yield return Item(i); }
            IAeccAlignmentEntity Wrap(AlignmentEntity e)
            {
                int order = Enumerable.Range(0, items.Count).First(i => items[i].EntityId == e.EntityId);
                int before = order > 0 ? items[order - 1].EntityId : 0, after = order < items.Count - 1 ? items[order + 1].EntityId : 0;
                var c = (AlignmentCurve)e;
                switch (e)
                {
                    case AlignmentLine _: return new Ent(AeccAlignmentEntityType.aeccTangent, e.EntityId, c.StartStation, c.EndStation, c.Length, before, after);
                    case AlignmentArc arc: return new ArcEnt(e.EntityId, c.StartStation, c.EndStation, before, after, arc.Radius, arc.Clockwise, arc.Delta);
                    case AlignmentSpiral sp: return new SpiralEnt(e.EntityId, c.StartStation, c.EndStation, before, after, sp.A, sp.RadiusIn, sp.RadiusOut, sp.Direction);
                    case AlignmentSCS g:
                        {
                            var si = g.SpiralIn; var ar = g.Arc; var so = g.SpiralOut;
                            return new GroupEnt(e.EntityId, c.StartStation, c.EndStation, before, after,
                                si == null ? null : new SpiralEnt(0, si.StartStation, si.EndStation, 0, 0, si.A, si.RadiusIn, si.RadiusOut, si.Direction),
                                new ArcEnt(0, ar.StartStation, ar.EndStation, 0, 0, ar.Radius, ar.Clockwise, ar.Delta),
                                so == null ? null : new SpiralEnt(0, so.StartStation, so.EndStation, 0, 0, so.A, so.RadiusIn, so.RadiusOut, so.Direction));
                        }
                    // Any entity kind other than a line, arc, spiral or AlignmentSCS is reported
                    // here as a spiral-curve-spiral group with no parts, whereas Civil 3D gives
                    // each kind of group its own entity type.
                    default: return new Ent(AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup, e.EntityId, c.StartStation, c.EndStation, c.Length, before, after);
                }
            }
        }
        class Ent : IAeccAlignmentTangent
        {
            public Ent(AeccAlignmentEntityType t, int id, double s, double e, double len, int before, int after) { Type = t; Id = id; StartingStation = s; EndingStation = e; Length = len; EntityBefore = before; EntityAfter = after; }
            public AeccAlignmentEntityType Type { get; }
            public int Id { get; }
            public double StartingStation { get; }
            public double EndingStation { get; }
            public double Length { get; }
            public int EntityBefore { get; }
            public int EntityAfter { get; }
        }
        class ArcEnt : Ent, IAeccAlignmentArc
        {
            public ArcEnt(int id, double s, double e, int before, int after, double r, bool cw, double delta) : base(AeccAlignmentEntityType.aeccArc, id, s, e, e - s, before, after) { Radius = r; Clockwise = cw; DeflectedAngle = delta; }
            public double Radius { get; }
            public bool Clockwise { get; }
            public double DeflectedAngle { get; }
            public double ExternalTangent => Radius * Math.Tan(DeflectedAngle / 2);
            public double ExternalSecant => Radius * (1 / Math.Cos(DeflectedAngle / 2) - 1);
        }
        class SpiralEnt : Ent, IAeccAlignmentSpiral
        {
            public SpiralEnt(int id, double s, double e, int before, int after, double a, double rin, double rout, Autodesk.Civil.SpiralDirectionType d) : base(AeccAlignmentEntityType.aeccSpiral, id, s, e, e - s, before, after)
            { A = a; RadiusIn = rin; RadiusOut = rout; Direction = d == Autodesk.Civil.SpiralDirectionType.DirectionLeft ? AeccAlignmentSpiralDirectionType.aeccAlignmentSpiralDirectionLeft : AeccAlignmentSpiralDirectionType.aeccAlignmentSpiralDirectionRight; }
            public double A { get; }
            public double RadiusIn { get; }
            public double RadiusOut { get; }
            public AeccAlignmentSpiralDirectionType Direction { get; }
        }
        class GroupEnt : Ent, IAeccAlignmentSCSGroup
        {
            public GroupEnt(int id, double s, double e, int before, int after, IAeccAlignmentSpiral si, IAeccAlignmentArc arc, IAeccAlignmentSpiral so) : base(AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup, id, s, e, e - s, before, after) { SpiralIn = si; Arc = arc; SpiralOut = so; }
            public IAeccAlignmentSpiral SpiralIn { get; }
            public IAeccAlignmentArc Arc { get; }
            public IAeccAlignmentSpiral SpiralOut { get; }
        }
    }
}

namespace Autodesk.AECC.Interop.UiLand
{
    public partial interface IAeccDocument
    {
        AeccAlignmentsSiteless AlignmentsSiteless { get; }
        AeccSites Sites { get; }
        IAeccProfileViewBandStyles ProfileViewBandStyles { get; }
        AeccDatabase Database { get; }
    }

    public partial class AeccDocumentStandIn : AeccDatabase
    {
        /// <summary>
        /// Lists every alignment in the drawing that is not erased, because this stub places none
        /// in a site; in Civil 3D, alignments that belong to a site are left out of this
        /// collection.
        /// </summary>
        public AeccAlignmentsSiteless AlignmentsSiteless => new AlignmentList(db.AllObjects.OfType<CivilAlignment>().Where(a => !a.IsErased).ToList());
        public AeccSites Sites => new SiteList(db);
        public IAeccProfileViewBandStyles ProfileViewBandStyles => new ProfileViewBandStyles(db);
        public AeccDatabase Database => this;
        public IAeccSettingsRoot Settings => new DrawingSettingsView(db);
    }
}
