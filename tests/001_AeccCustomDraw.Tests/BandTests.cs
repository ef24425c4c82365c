using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using AcadHost;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.Civil.DatabaseServices;

namespace AeccCustomDraw.Tests
{
    /// <summary>The example drawing 001_AeccCustomDraw/example/bands.json: alignment stations 0–400 with the
    /// equation raw 300 → 320; EG PVIs (0,50) (60,52) (140,49) (220,53.5) (300,51) (400,52); FG PVIs (0,50.5),
    /// (150,53.5) parabola L=80, (300,50.5) circle R=2000, (400,51.5); views at Y=-300 (JH bands) and Y=-700
    /// (HRDB bands), each band 0.015 × 1000 = 15 high, band i spanning Y0-15(i+1) … Y0-15i.</summary>
    public class BandTests
    {
        internal static Host host;
        internal static string Example()
        {
            var dir = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(dir, "001_AeccCustomDraw", "example", "bands.json"))) dir = Path.GetDirectoryName(dir);
            return Path.Combine(dir, "001_AeccCustomDraw", "example", "bands.json");
        }
        internal static Database Open(string drawing = null)
        {
            host = new Host(new PeekableReader(new string[0]), new StringWriter());
            var db = host.Open(drawing ?? Example()).Database;
            host.Load(typeof(MyPlugin).Assembly);
            return db;
        }
        internal static ProfileView View(Database db, string handle) => (ProfileView)db.GetObjectId(false, new Handle(Convert.ToInt64(handle, 16)), 0).GetObject(OpenMode.ForRead);
        /// <summary>Draws the view as the host's regen does: through the registered overrule.</summary>
        internal static List<Primitive> Draw(ProfileView v) { var wd = new RecordingWorldDraw(); v.WorldDraw(wd); return wd.Primitives; }
        /// <summary>Texts of band i of a view whose origin is at y0, by X.</summary>
        static Dictionary<double, string> Texts(List<Primitive> ps, double y0, int band) =>
            ps.Where(p => p.Kind == "text" && p.Points[0].Y < y0 - 15 * band && p.Points[0].Y > y0 - 15 * (band + 1))
              .GroupBy(p => Math.Round(p.Points[0].X, 3)).ToDictionary(g => g.Key, g => g.Last().Text);

        [Fact]
        public void JhProfileDataBandsShowDistancesStationsHeightsAndCutFill()
        {
            var ps = Draw(View(Open(), "D0"));
            var sd = Texts(ps, -300, 0);   // 単距離: distance from the station before
            Assert.Equal("20.000", sd[20]);
            Assert.Equal("10.000", sd[110]);                        // parabola BVC 150 - 80/2
            Assert.Equal("10.007", sd[270.007]);                    // circle BVC 300 - 2000·tan(Δθ/2)·cos θ1
            var st = Texts(ps, -300, 1);   // 測点: shown station (equation raw 300 → 320)
            Assert.Equal("1", st[100]);
            Assert.Equal("+20", st[300]);
            Assert.Equal("4", st[380]);
            var ds = Texts(ps, -300, 2);   // 累加距離: raw distance
            Assert.Equal("300.00", ds[300]);
            var gh = Texts(ps, -300, 3);   // 地盤高: EG
            Assert.Equal("51.200", gh[320]);                        // 51 + 0.01·20
            var ph = Texts(ps, -300, 4);   // 計画高: FG
            Assert.Equal("53.100", ph[150]);                        // 53.5 - (0.02+0.02)·80/8
            Assert.Equal("50.725", ph[300]);                        // 50.5 + R(1/cos(Δθ/2) - 1)
            var ct = Texts(ps, -300, 5);   // 切土高: EG - FG > 0
            Assert.Equal("0.30", ct[60]);                           // 52.000 - 51.700
            Assert.False(ct.ContainsKey(20));                       // 50.667 < 50.900: no cut
            var fl = Texts(ps, -300, 6);   // 盛土高: FG - EG > 0
            Assert.Equal("0.50", fl[0]);
            Assert.False(fl.ContainsKey(60));
            var tick = ps.First(p => p.Kind == "line" && Math.Abs(p.Points[0].X - 20) < 1e-9 && Math.Abs(p.Points[0].Y + 300) < 1e-9);
            Assert.Equal(-302, tick.Points[1].Y, 9);                 // tick 0.002·1000 down from the band top
        }

        [Fact]
        public void DistanceBandCountsTheSecondStationFromTheFirst()
        {
            var db = Open();
            ((Alignment)View(db, "D0").AlignmentId.GetObject(OpenMode.ForWrite)).StartingStation = -10; // profiles still start at 0
            Assert.Equal("10.000", Texts(Draw(View(db, "D0")), -300, 0)[0]);    // not 0 - 0 (an empty label)
        }

        [Fact]
        public void HrdbBandsShowCorrectionsProvisionalLevelsAndCurveSections()
        {
            var ps = Draw(View(Open(), "D1"));
            Assert.Equal("0.400", Texts(ps, -700, 0)[150]);          // 補正値: tangent 53.5 - curve 53.1
            Assert.Equal("53.500", Texts(ps, -700, 1)[150]);         // 仮施工基面高: tangent elevation at the PVI
            var vc = ps.Where(p => p.Text != null && p.Points[0].Y < -730 && p.Points[0].Y > -745).Select(p => p.Text).ToList(); // 補正区分
            Assert.Contains("VCI=-4.000%", vc);
            Assert.Contains("VCL=80.000M", vc);
            Assert.Equal(new[] { "拡幅" }, Texts(ps, -700, 3).Values); // 拡幅: frame and title only
        }

        [Fact]
        public void CompareDrawsNothingAndOnceItEndsTheBandsComeBack()
        {
            var db = Open();
            host.RunLine("COMPARE");   // the host regenerates the screen while the comparison runs
            Assert.Empty(BuiltInCommands.LastRegen.First(kv => kv.Key.Handle.ToString() == "D0").Value);
            Assert.Contains(Draw(View(db, "D0")), p => p.Text == "単 距 離");   // the drawing open at load sees COMPARE end
        }

        [Fact]
        public void BannerIsDrawnWhenTheFirstAlignmentHasNoViewAndTheDrawingNoSite()
        {
            var db = Open();
            db.AddObject(new Alignment { Name = "側道", Layer = "0" }, db.CurrentSpaceId, 0x90);   // first siteless alignment, no profile view
            Assert.Contains(Draw(View(db, "D0")), p => p.Text == "{\\fStandard;DL=45.0}");
        }

        [Fact]
        public void BannerLinesOfEachFinishedGroundProfileUseTheWholeView()
        {
            var db = Open();
            var fg = (Profile)db.GetObjectId(false, new Handle(0xB1), 0).GetObject(OpenMode.ForRead);
            db.AddObject(new Profile { Name = "FG2", AlignmentId = fg.AlignmentId, ProfileType = ProfileType.FG, StyleId = fg.StyleId,   // a first FG profile 0–200
                PVIList = { new ProfilePVI { Station = 0, Elevation = 50.5 }, new ProfilePVI { Station = 100, Elevation = 52.5, Curve = VerticalCurveType.Parabola, CurveLength = 40 },
                            new ProfilePVI { Station = 200, Elevation = 50.5 } } }, db.CurrentSpaceId, 0xAF);
            foreach (var (view, y0) in new[] { ("D0", -300.0), ("D3", -1500.0), ("D4", -1900.0) })   // JH, MLIT, HRDB banners
                Assert.Contains(Draw(View(db, view)), p => p.Kind == "line" && Math.Abs(p.Points[0].X - 270.007) < 1e-3
                    && Math.Abs(p.Points[1].X - 270.007) < 1e-3 && Math.Max(p.Points[0].Y, p.Points[1].Y) > y0 + 1);   // FG's circle BVC, past 200
        }

        [Fact]
        public void ViewFromTheSideGetsOnlyTheProfileViewItself()
        {
            var db = Open();
            host.Document.Editor.SetCurrentView(new ViewTableRecord { ViewDirection = new Vector3d(1, -1, 1) });
            var ps = Draw(View(db, "D0"));
            Assert.Equal(4, ps.Count);
            Assert.All(ps, p => Assert.Equal("line", p.Kind));
        }
    }
}
