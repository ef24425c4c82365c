// Stand-in for Civil 3D's sites and feature lines (Autodesk.Civil.DatabaseServices.Site, FeatureLine):
// a site is a named object of the drawing; a feature line keeps the points of the curve it was made from,
// belongs to one site, and gives its plan area when closed.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.Civil.ApplicationServices;
using Newtonsoft.Json;

namespace Autodesk.Civil.DatabaseServices
{
    public class Site : Entity
    {
        public static ObjectId Create(CivilDocument doc, string name) => doc.Database.AddObject(new Site { Name = name }, doc.Database.NamedObjectsDictionaryId);
        public ObjectIdCollection GetFeatureLineIds() =>
            new ObjectIdCollection(Database.AllObjects.OfType<FeatureLine>().Where(f => !f.IsErased && f.SiteId == ObjectId).Select(f => f.ObjectId).ToArray());
        protected override IEnumerable<Point3d> ExtentPoints() => Enumerable.Empty<Point3d>();
    }

    public class FeatureLine : Entity
    {
        [JsonProperty] public List<Point3d> Points { get; set; } = new List<Point3d>();
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public bool Closed { get; set; }
        [JsonProperty] public ObjectId SiteId { get; set; }
        public override string DisplayName => "Feature Line";

        /// <summary>A feature line through the vertices of the curve (polyline, 3D polyline, line), in the site.</summary>
        public static ObjectId Create(string name, ObjectId curveId, ObjectId siteId)
        {
            var c = (Curve)curveId.GetObject(OpenMode.ForRead);
            var f = new FeatureLine { Name = name, SiteId = siteId, Closed = c.Closed, Layer = c.Layer };
            if (c is Polyline pl) for (int i = 0; i < pl.NumberOfVertices; i++) f.Points.Add(pl.GetPoint3dAt(i));
            else for (int i = 0; i <= (int)Math.Round(c.EndParam); i++) f.Points.Add(c.GetPointAtParameter(i));
            if (f.Closed && f.Points.Count > 1 && f.Points[0].DistanceTo(f.Points[f.Points.Count - 1]) < 1e-9) f.Points.RemoveAt(f.Points.Count - 1);
            var db = curveId.Database;
            var ms = (BlockTableRecord)((BlockTable)db.BlockTableId.GetObject(OpenMode.ForRead))[BlockTableRecord.ModelSpace].GetObject(OpenMode.ForWrite);
            return ms.AppendEntity(f);
        }
        /// <summary>The points of the line; a closed line ends where it began.</summary>
        public Point3dCollection GetPoints()
        {
            var r = new Point3dCollection(Points.ToArray());
            if (Closed && Points.Count > 0) r.Add(Points[0]);
            return r;
        }
        /// <summary>Plan area enclosed by a closed line (shoelace); 0 when open.</summary>
        public double Area
        {
            get
            {
                if (!Closed || Points.Count < 3) return 0;
                double a = 0;
                for (int i = 0, j = Points.Count - 1; i < Points.Count; j = i++) a += Points[j].X * Points[i].Y - Points[i].X * Points[j].Y;
                return Math.Abs(a) / 2;
            }
        }
        protected override IEnumerable<Point3d> ExtentPoints() => Points;
        protected override void DrawGeometry(WorldDraw wd) => wd.Geometry.Polyline(GetPoints(), Vector3d.ZAxis, IntPtr.Zero);
        public override string Describe() => base.Describe() + " points=" + Points.Count + (Closed ? " closed area=" + F(Area) : "");
    }
}

namespace Autodesk.Civil.ApplicationServices
{
    public partial class CivilDocument
    {
        public ObjectIdCollection GetSiteIds() =>
            new ObjectIdCollection(Database.AllObjects.OfType<DatabaseServices.Site>().Where(s => !s.IsErased).Select(s => s.ObjectId).ToArray());
        public ObjectIdCollection GetSurfaceIds() =>
            new ObjectIdCollection(Database.AllObjects.OfType<DatabaseServices.Surface>().Where(s => !s.IsErased).Select(s => s.ObjectId).ToArray());
    }
}
