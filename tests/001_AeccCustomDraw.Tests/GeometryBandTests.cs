using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.Civil.DatabaseServices;
using AeccCustomDraw.Logic;
using static AeccCustomDraw.Tests.BandTests;

namespace AeccCustomDraw.Tests
{
    /// <summary>The example's geometry views (bands 0.03 × 1000 = 30 high): D2 JH at Y=-1100, D3 MLIT at -1500
    /// (VG, HG, MLIT_2009HG), D4 HRDB at -1900. Alignment: tangent 0–100, spiral A=√(40·200) 100–140, arc R=200
    /// left 140–220, spiral 220–260, tangent; the arc level sits 12.5 below the centre line (1000·2.5/200).</summary>
    public class GeometryBandTests
    {
        static Primitive Text(List<Primitive> ps, string s) => ps.First(p => p.Text != null && p.Text.Contains(s));
        static bool HasLine(List<Primitive> ps, double x1, double y1, double x2, double y2) => ps.Any(p => p.Kind == "line"
            && Math.Abs(p.Points[0].X - x1) < 1e-3 && Math.Abs(p.Points[0].Y - y1) < 1e-3 && Math.Abs(p.Points[1].X - x2) < 1e-3 && Math.Abs(p.Points[1].Y - y2) < 1e-3);
        static IEnumerable<DBObject> ModelSpace(Database db) => ((BlockTableRecord)db.CurrentSpaceId.GetObject(OpenMode.ForRead)).Cast<ObjectId>().Select(id => id.GetObject(OpenMode.ForRead));

        [Fact]
        public void JhLayoutShowsCurvePointsMarkersAndTheBanner()
        {
            var ps = Draw(View(Open(), "D2"));
            Assert.Equal(157.875, Text(ps, "2000.000").Points[0].X, 3);      // PVI symbol at 150: radius, length, grades, station
            Assert.Contains(ps, p => p.Text == "80.000");
            Assert.Contains(ps, p => p.Text == "2.000 %");
            Assert.Equal(109.167, Text(ps, "52.700").Points[0].X, 3);         // slip 7: BVC marker captions 50.5+0.02·110
            Assert.Contains(ps, p => p.Text == "+10.000");
            Assert.Equal(-1157.25, Text(ps, "R=200.000").Points[0].Y, 3);     // arc level 12.5 below the centre line
            Assert.Contains(ps, p => p.Text == "1+0.000");                    // KA station marker
            Assert.True(HasLine(ps, 220, -1157.5, 260, -1145));               // outgoing spiral ramps back (infinite radius out)
            Assert.Contains(ps, p => p.Text == "{\\fStandard;DL=45.0}");
            Assert.True(HasLine(ps, 110, -1023, 110, -1100));                 // slip 5: BVC drop line from 52.7, not the PVI's 53.5
        }

        [Fact]
        public void MlitLayoutShowsGradesLevelChordAnd2009Band()
        {
            var ps = Draw(View(Open(), "D3"));
            Assert.Contains(ps, p => p.Text == "i=2.000 %");
            Assert.Contains(ps, p => p.Text == "L=150.000m");
            Assert.Equal(new Point3d(150, -1515, 0), Text(ps, "53.500").Points[0]);
            Assert.True(HasLine(ps, 140, -1557.5, 220, -1557.5));              // slip 2: level chord
            Assert.Contains(ps, p => p.Text == "{\\fStandard;R=200.000}" && Math.Abs(p.Points[0].Y + 1587.25) < 1e-3); // slip 1: 2009 band in place
            Assert.Contains(ps, p => p.Text == "{\\fStandard;VCL=80.000m}");
        }

        [Fact]
        public void HrdbLayoutShowsSignedGradesIpLabelAndDropLines()
        {
            var ps = Draw(View(Open(), "D4"));
            Assert.Equal(225, Text(ps, "I=-2.000 %").Points[0].X, 3);
            var ip = Text(ps, "IP.1 (L)");                                    // slip 3: an arc inside the view keeps its line and IP label
            Assert.Contains("TL=40.542 CL=80.000 SL=4.068", ip.Text);         // 200·tan(0.2), 80, 200·(1/cos(0.2)-1)
            Assert.True(HasLine(ps, 140, -1957.5, 220, -1957.5));
            Assert.Contains(ps, p => p.Text == "{\\fStandard;KE=260.000}");
            Assert.Contains(ps, p => p.Text == "{\\fStandard;P=1+50.000}");
        }

        [Fact]
        public void SpiralCutByTheViewStartOrEndRampsFromTheCentreLine()
        {
            var db = Open();
            foreach (var (v, y) in new[] { ("D2", -1100), ("D3", -1500), ("D4", -1900) })  // JH, MLIT, HRDB
            {
                View(db, v).StationStart = 120;                                          // halfway into the spiral 100–140
                View(db, v).StationEnd = 240;                                            // and into the spiral 220–260
                var ps = Draw(View(db, v));
                Assert.True(HasLine(ps, 0, y - 51.25, 20, y - 57.5));                   // centre -45, half of 12.5 below
                Assert.True(HasLine(ps, 100, y - 57.5, 120, y - 51.25));                // from the arc's level back to half of it
            }
        }

        [Fact]
        public void JhCurveRunningPastTheViewEndDrawsNoClosingLineThroughThePvi()
        {
            var db = Open();
            View(db, "D2").StationEnd = 320;                                             // the circle at 300 runs to 330
            var ps = Draw(View(db, "D2"));
            Assert.True(HasLine(ps, 313.5, -1115, 320, -1115));                          // from the PVI circle to the view end
            Assert.False(HasLine(ps, 192.25, -1115, 320, -1115));                        // not again from the parabola's end
        }

        [Fact]
        public void JhViewBetweenTwoCurvesLabelsTheStraightBetweenThem()
        {
            var db = Open();
            View(db, "D2").StationStart = 180;                                          // the parabola's end 190 and the circle's begin, no PVI
            View(db, "D2").StationEnd = 280;
            var ps = Draw(View(db, "D2"));
            Assert.Contains(ps, p => p.Text == "i=-2.000 %");
            Assert.Contains(ps, p => p.Text == "L=80.007M");                              // 190 to the circle's begin 270.007
            Assert.True(HasLine(ps, 0, -1115, 7.75, -1115));                               // view start to the end marker at 190
            Assert.True(HasLine(ps, 92.257, -1115, 100, -1115));                           // the begin marker to the view end
        }

        [Fact]
        public void ViewBetweenTwoCurvesShowsTheGradeLeavingTheCurveBeforeIt()
        {
            var db = Open();
            foreach (var (v, i, l) in new[] { ("D3", "i=1.000 %", "L=90.000m"), ("D4", "I=1.000 %", "L=90.000M") })  // MLIT, HRDB
            {
                View(db, v).StationStart = 310;                                          // past the curves at 150 and 300
                View(db, v).StationEnd = 390;
                var ps = Draw(View(db, v));
                Assert.Contains(ps, p => p.Text == i);                                   // grade out of 300, not of 150 (-2 %)
                Assert.Contains(ps, p => p.Text == l);                                   // from the PVI at 300 to the view end
            }
        }

        [Fact]
        public void HrdbBandsLabelACurveRunningThroughTheWholeView()
        {
            var db = Open();
            View(db, "D1").StationStart = 120;                                           // inside the parabola 110–190
            View(db, "D1").StationEnd = 160;
            var ps = Draw(View(db, "D1"));
            Assert.Contains(ps, p => p.Text == "0.400" && Math.Abs(p.Points[0].X - 30) < 1e-3 && p.Points[0].Y > -715); // 補正値 at the PVI 150
            Assert.True(HasLine(ps, 0, -715, 40, -715));                                 // band frame across the view
            Assert.Contains(ps, p => p.Text == "53.500" && Math.Abs(p.Points[0].X - 30) < 1e-3);  // 仮施工基面高 at the PVI
            Assert.Contains(ps, p => p.Text == "VCL=80.000M");                           // 補正区分
        }

        [Fact]
        public void ExplodeAfterARegenAddsOneTriangle()
        {
            var db = Open();
            host.RunLine("REGEN");
            host.RunLine("EXPLODE");
            var texts = ModelSpace(db).OfType<MText>().Select(t => t.Contents).ToList();
            Assert.Equal(new[] { "{\\fStandard;1:1000}", "{\\fStandard;1:100}", "{\\fStandard;S}" }, texts); // last banner: HRDB, flag 1
            Assert.Equal(3, ModelSpace(db).OfType<Line>().Count());
        }

        [Fact]
        public void ExportDrawsTheTriangleWithTheVerticalScaleAndHrdbFlag()
        {
            var db = Open();
            AcrxEntryPoint.CommandWillStart(null, new CommandEventArgs("EXPORTC3DDRAWING"));
            try { Draw(View(db, "D2")); Draw(View(db, "D4")); }
            finally { AcrxEntryPoint.CommandWillStart(null, new CommandEventArgs("")); }
            var texts = ModelSpace(db).OfType<MText>().Select(t => t.Contents).ToList();
            Assert.Equal(2, texts.Count(t => t == "{\\fStandard;1:100}"));   // slip 4: 1000/10, not 1000/15
            Assert.Single(texts, "{\\fStandard;S}");                         // slip 4: HRDB flag 1
        }

        [Fact]
        public void AViewNotFoundDrawsNoBandOfAnotherView()
        {
            var db = Open();
            var d0 = View(db, "D0");
            Draw(d0);
            var wd = new RecordingWorldDraw();
            var stray = new ProfileView { AlignmentId = d0.AlignmentId, BottomBands = d0.BottomBands };
            Assert.False(MyPlugin.acrxEntryPoint.JPAeccProfileViewBandDraw(stray, new Point3d(0, -300, 0), 0, wd)); // slip 6
            Assert.Empty(wd.Primitives);
        }

        [Fact]
        public void LiftedGradeLabelStepsStraightDown()
        {
            Open();
            var g = new CGPObjEx { DrawType = 2, IsLiftUp = true, Length = 5, Radius = 2, TextHeight = 2.5, Position = new Point3d(0, 0, 0) };
            var wd = new RecordingWorldDraw();
            g.Create(wd);
            var lines = wd.Primitives.Where(p => p.Kind == "line").ToList();
            Assert.Contains(lines, p => p.Points[0].X == 1 && p.Points[1].X == 1 && p.Points[1].Y < p.Points[0].Y); // slip 8: the step
            Assert.DoesNotContain(lines, p => p.Points[0].X == 0 && p.Points[1].X == 1 && p.Points[1].Y < p.Points[0].Y);
        }

        [Fact]
        public void InlineGradeLabelStepsBackStraightAndEndsAtItsLength()
        {
            Open();
            var g = new CGPObjEx { DrawType = 2, IsLiftUp = true, Length = 40, Radius = 2, TextHeight = 2.5, Position = new Point3d(0, 0, 0) };
            g.ShowString[0] = "i=2.000 %";
            g.ShowString[1] = "L=40.000m";
            var wd = new RecordingWorldDraw();
            g.Create(wd);
            var lines = wd.Primitives.Where(p => p.Kind == "line").ToList();
            Assert.Equal(40, lines.Max(p => p.Points[1].X), 9);
            Assert.Equal(2, lines.Count(p => p.Points[0].X == p.Points[1].X));                 // the step up and the step back
            Assert.True(Text(wd.Primitives, "L=").Points[0].Y < Text(wd.Primitives, "i=").Points[0].Y); // the length below the slope
        }

        [Fact]
        public void SpanSymbolWithoutFullCirclesCutsShortEndsAndKeepsRoomyOnes()
        {
            Open();
            var g = new CGPObjectX { Length = 14, Radius = 4, TextHeight = 2.5 };        // text 10 + gaps 2 + 4 is 2 more than 14
            var wd = new RecordingWorldDraw();
            g.Create(wd);                                                               // IsDrawCircle false, centred
            Assert.Equal(new[] { 0.0, 0, 14, 14 }, wd.Primitives.Where(p => p.Kind == "arc").Select(p => p.Points[0].X).OrderBy(x => x)); // cut at both ends
            Assert.True(HasLine(wd.Primitives, 12, 0, 13, 0));                          // from the break to the end chord
            g = new CGPObjectX { Length = 20, Radius = 4, TextHeight = 2.5 };
            wd = new RecordingWorldDraw();
            g.Create(wd);
            Assert.Equal(2, wd.Primitives.Count(p => p.Kind == "circle"));               // room enough: whole circles
        }
    }
}
