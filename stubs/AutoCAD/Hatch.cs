// Stand-in for AutoCAD's Hatch (Autodesk.AutoCAD.DatabaseServices.Hatch, HatchPatternType, HatchLoopTypes):
// a hatch keeps its pattern and the boundary objects of its loops, and draws the filled area as a polygon
// through the boundary curves' points.
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Newtonsoft.Json;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum HatchPatternType { PreDefined = 1 }
    public enum HatchLoopTypes { SelfIntersecting = 64 }

    public class Hatch : Entity
    {
        [JsonProperty] public string PatternName { get; private set; } = "SOLID";
        [JsonProperty] public HatchPatternType PatternType { get; private set; } = HatchPatternType.PreDefined;
        [JsonProperty] public double PatternScale { get; set; } = 1;
        [JsonProperty] public double PatternAngle { get; set; }
        public bool Associative { get; set; }
        /// <summary>The boundary points of each loop, taken from the boundary objects when the loop is appended.</summary>
        [JsonProperty] public List<List<Point3d>> Loops { get; set; } = new List<List<Point3d>>();
        public void SetHatchPattern(HatchPatternType type, string name) { PatternType = type; PatternName = name; }
        public void AppendLoop(HatchLoopTypes loopType, ObjectIdCollection ids)
        {
            var pts = new List<Point3d>();
            foreach (ObjectId id in ids)
            {
                if (!(id.GetObject(OpenMode.ForRead) is Curve c)) continue;
                int n = c is Line ? 1 : 32;
                for (int i = 0; i <= n; i++) pts.Add(c.GetPointAtParameter(c.StartParam + (c.EndParam - c.StartParam) * i / n));
            }
            Loops.Add(pts);
        }
        public void EvaluateHatch(bool underEstimateNumLines) { }
        protected override IEnumerable<Point3d> ExtentPoints() => Loops.SelectMany(l => l);
        protected override void DrawGeometry(WorldDraw wd)
        {
            foreach (var l in Loops) wd.Geometry.Polygon(new Point3dCollection(l.ToArray()));
        }
        public override string Describe() => base.Describe() + " " + PatternName + ", " + Loops.Count + " loops";
    }

    public partial class Database
    {
        /// <summary>Loads a linetype by name (the stand-in has no .lin files: the record is made with the name).</summary>
        public void LoadLineTypeFile(string name, string fileName)
        {
            var lt = (LinetypeTable)LinetypeTableId.GetObject(OpenMode.ForWrite);
            lt.Add(new LinetypeTableRecord { Name = name, AsciiDescription = name + " (" + fileName + ")" });
        }
    }
}
