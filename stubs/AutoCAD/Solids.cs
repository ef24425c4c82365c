// Stand-in for AutoCAD's swept surfaces and solids (Autodesk.AutoCAD.DatabaseServices.ExtrudedSurface,
// SweepOptions, Solid3d): a profile curve's vertices extruded along a vector make a strip of quads; a
// thickened strip is a thin solid that keeps the corners of its slabs and computes its volume.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Newtonsoft.Json;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class SweepOptions : Runtime.DisposableWrapper { }

    /// <summary>The profile's vertices and the extrusion vector.</summary>
    public class ExtrudedSurface : Entity
    {
        [JsonProperty] public List<Point3d> Profile { get; set; } = new List<Point3d>();
        [JsonProperty] public Vector3d Direction { get; set; }

        public void CreateExtrudedSurface(Entity sweepEntity, Vector3d direction, SweepOptions options)
        {
            if (direction.Length == 0) throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "zero extrusion");
            var c = sweepEntity as Curve ?? throw new Runtime.Exception(Runtime.ErrorStatus.NotApplicable, "not a curve: " + sweepEntity.GetType().Name);
            int n = c is Polyline3d ? (int)Math.Round(c.EndParam) : 16;
            Profile = Enumerable.Range(0, n + 1).Select(i => c.GetPointAtParameter(c.StartParam + (c.EndParam - c.StartParam) * i / n)).ToList();
            Direction = direction;
        }

        /// <summary>Quads (a, b, b+d, a+d) of the strip, degenerate ones left out.</summary>
        internal IEnumerable<Point3d[]> Quads()
        {
            for (int i = 0; i + 1 < Profile.Count; i++)
            {
                Point3d a = Profile[i], b = Profile[i + 1];
                if ((b - a).CrossProduct(Direction).Length < 1e-12) continue;
                yield return new[] { a, b, b + Direction, a + Direction };
            }
        }

        /// <summary>A thin solid: each quad pushed out by thickness along its normal (on both sides when asked).</summary>
        public Solid3d Thicken(double thickness, bool bothSides)
        {
            var s = new Solid3d { Layer = Layer };
            foreach (var q in Quads())
            {
                var n = (q[1] - q[0]).CrossProduct(Direction).GetNormal();
                var lo = bothSides ? n * -thickness : new Vector3d(0, 0, 0); var hi = n * thickness;
                s.Corners.AddRange(q.Select(p => p + lo).Concat(q.Select(p => p + hi)));
                s.Volume += (q[1] - q[0]).CrossProduct(Direction).Length * (hi - lo).Length;
            }
            if (s.Corners.Count == 0) throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "nothing to thicken");
            return s;
        }

        protected override IEnumerable<Point3d> ExtentPoints() => Profile.Concat(Profile.Select(p => p + Direction));
        protected override void DrawGeometry(WorldDraw wd) { foreach (var q in Quads()) wd.Geometry.Polyline(new Point3dCollection(q.Concat(new[] { q[0] }).ToArray()), Vector3d.ZAxis, IntPtr.Zero); }
    }

    /// <summary>A solid kept as the corners of its slabs (eight per slab) and its volume.</summary>
    public class Solid3d : Entity
    {
        [JsonProperty] public List<Point3d> Corners { get; set; } = new List<Point3d>();
        [JsonProperty] public double Volume { get; set; }
        protected override IEnumerable<Point3d> ExtentPoints() => Corners;
        protected override void DrawGeometry(WorldDraw wd)
        {
            for (int i = 0; i + 8 <= Corners.Count; i += 8)
                wd.Geometry.Polyline(new Point3dCollection(Corners.Skip(i).Take(4).Concat(new[] { Corners[i] }).ToArray()), Vector3d.ZAxis, IntPtr.Zero);
        }
        public override string Describe() => base.Describe() + " slabs=" + Corners.Count / 8 + " volume=" + Volume.ToString("0.########", System.Globalization.CultureInfo.InvariantCulture)
            + (Corners.Count > 0 ? " extents " + F(GeometricExtents.MinPoint) + "-" + F(GeometricExtents.MaxPoint) : "");
    }
}
