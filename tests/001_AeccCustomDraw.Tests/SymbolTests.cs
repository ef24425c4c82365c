using System;
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Newtonsoft.Json.Linq;
using static AeccCustomDraw.Tests.BandTests;

namespace AeccCustomDraw.Tests
{
    /// <summary>The drawing helpers of Logic/ as the JH geometry view D2 (example drawing, origin Y=-1100) draws them:
    /// 縦断線形図 band centre at Y=-1115, 平面線形曲率図 band centre at Y=-1145.</summary>
    public class SymbolTests
    {
        /// <summary>The example drawing with its alignment's entities replaced.</summary>
        static Database OpenWithAlignment(string entities)
        {
            var j = JObject.Parse(File.ReadAllText(Example()));
            j["objects"].First(o => (string)o["type"] == "Alignment")["Entities"] = JArray.Parse(entities);
            var path = Path.Combine(Path.GetTempPath(), "001_symbols.json");
            File.WriteAllText(path, j.ToString());
            return Open(path);
        }

        [Fact]
        public void GradeLabelWithNoCurveInViewRunsAlongTheSpanAndMirrorsDownhill()
        {
            var db = Open();
            View(db, "D2").StationStart = 200;                  // FG falls 2 % from 150 to the curve at 270: no curve point in view
            View(db, "D2").StationEnd = 260;
            var grade = Draw(View(db, "D2")).Where(p => p.Kind == "line" && p.Color == 1 && p.Points[0].Y < -1100 && p.Points[0].Y > -1130).ToList(); // the CGPObjXChild leader
            Assert.Contains(grade, p => p.Points[0].X == 0 && p.Points[0].Y == -1115 && p.Points[1].X == 60 && p.Points[1].Y == -1115); // along the span, not to X=0
            Assert.True(grade.OrderBy(p => p.Points[1].X).Last().Points[1].Y < -1115);   // downhill: the far stroke drops below the centre
        }

        [Fact]
        public void CompoundCurveJunctionGetsAFullyFilledStationMarker()
        {
            var db = OpenWithAlignment("[{'Type':'Line','Start':[0.0,0.0],'Direction':0.0,'Length':100.0},{'Type':'Arc','Radius':200.0,'Length':80.0,'Turn':'Left'},"
                + "{'Type':'Arc','Radius':400.0,'Length':80.0,'Turn':'Left'},{'Type':'Line','Length':140.0}]");
            int before = ((BlockTableRecord)db.CurrentSpaceId.GetObject(OpenMode.ForRead)).Cast<ObjectId>().Count();
            var ps = Draw(View(db, "D2"));                       // arc 100–180 then arc 180–260: HatchType 1 at 180
            var fill = ps.Single(p => p.Kind == "polygon" && p.Points.All(q => Math.Abs(q.X - 180) < 2.26 && Math.Abs(q.Y + 1145) < 2.26));
            Assert.Equal(177.75, fill.Points.Min(q => q.X), 3);  // the whole disc of radius 30·1.5/20, both halves
            Assert.Equal(182.25, fill.Points.Max(q => q.X), 3);
            Assert.Equal(before, ((BlockTableRecord)db.CurrentSpaceId.GetObject(OpenMode.ForRead)).Cast<ObjectId>().Count()); // nothing left in model space
        }

        [Fact]
        public void SpiralGroupFollowedByATangentEndsWithALeftHalfFilledMarker()
        {
            var db = OpenWithAlignment("[{'Type':'Line','Start':[0.0,0.0],'Direction':0.0,'Length':100.0},{'Type':'SpiralCurveSpiral','Parts':["
                + "{'Type':'Spiral','RadiusIn':0,'RadiusOut':200.0,'Length':40.0,'Turn':'Left'},{'Type':'Arc','Radius':200.0,'Length':80.0,'Turn':'Left'},"
                + "{'Type':'Spiral','RadiusIn':200.0,'RadiusOut':0,'Length':40.0,'Turn':'Left'}]},{'Type':'Line','Length':140.0}]");
            var ps = Draw(View(db, "D2"));                       // group 100–260, then a tangent: HatchType 2 at 260
            Assert.Contains(ps, p => p.Kind == "polygon" && p.Points.All(q => q.X > 257.74 && q.X < 260.001 && Math.Abs(q.Y + 1145) < 2.26));
        }
    }
}
