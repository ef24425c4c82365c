// Stand-in for AutoCAD's attached point clouds (Autodesk.AutoCAD.DatabaseServices.PointCloudEx): the
// entity keeps the file it was attached from (a plain text file of "x y z" lines, spaces, commas or tabs)
// and where it was placed; its points are read from the file.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Newtonsoft.Json;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class PointCloudEx : Entity
    {
        [JsonProperty] public string FileName { get; set; } = "";
        [JsonProperty] public Point3d Location { get; set; }
        [JsonProperty] public double Scale { get; set; } = 1;
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public double Rotation { get; set; }
        /// <summary>The file's points placed in the drawing (scaled, rotated about the origin, moved to the location).</summary>
        public List<Point3d> GetPoints()
        {
            var m = Matrix3d.Displacement(Location.GetAsVector()) * Matrix3d.Rotation(Rotation, Vector3d.ZAxis, Point3d.Origin) * Matrix3d.Scaling(Scale, Point3d.Origin);
            var pts = new List<Point3d>();
            foreach (var line in File.ReadLines(FileName))
            {
                var v = line.Split(new[] { ' ', ',', '\t' }, StringSplitOptions.RemoveEmptyEntries);
                if (v.Length < 3 || !double.TryParse(v[0], NumberStyles.Float, CultureInfo.InvariantCulture, out var x)
                    || !double.TryParse(v[1], NumberStyles.Float, CultureInfo.InvariantCulture, out var y) || !double.TryParse(v[2], NumberStyles.Float, CultureInfo.InvariantCulture, out var z)) continue;
                pts.Add(new Point3d(x, y, z).TransformBy(m));
            }
            return pts;
        }
        protected override IEnumerable<Point3d> ExtentPoints() => GetPoints();
        protected override void DrawGeometry(WorldDraw wd) { foreach (var p in GetPoints()) wd.Geometry.Polyline(new Point3dCollection { p, p }, Vector3d.ZAxis, IntPtr.Zero); }
        public override string Describe() => base.Describe() + " file=" + FileName + " at " + F(Location);
    }
}
