// The host's projection of objects into section views (Civil 3D's PROJECTOBJECTSTOMULTISECT): asks for a section
// view and the objects to project, and records in every section view of that view's group each selected object
// (3D solid, 3D polyline, COGO point) whose plan extents the view's sample line crosses.
using System;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil.DatabaseServices;

namespace AcadHost
{
    public static class SectionProjectionCommand
    {
        [CommandMethod("PROJECTOBJECTSTOMULTISECT")]
        public static void ProjectObjectsToMultiSect()
        {
            var ed = Application.DocumentManager.MdiActiveDocument.Editor;
            var pe = ed.GetEntity(new PromptEntityOptions("\nSelect a section view: "));
            if (pe.Status != PromptStatus.OK) return;
            if (!(pe.ObjectId.GetObject(OpenMode.ForRead) is SectionView view)) { ed.WriteMessage("\nNot a section view.\n"); return; }
            var ps = ed.GetSelection(new PromptSelectionOptions { MessageForAdding = "\nSelect objects to project: " });
            if (ps.Status != PromptStatus.OK) return;
            var db = view.Database;
            var views = db.AllObjects.OfType<SectionView>().Where(v => !v.IsErased && v.GroupId == view.GroupId).ToList();
            int n = 0;
            foreach (var id in ps.Value.GetObjectIds())
            {
                var e = id.GetObject(OpenMode.ForRead) as Autodesk.AutoCAD.DatabaseServices.Entity;
                if (!(e is Solid3d || e is Polyline3d || e is CogoPoint)) continue;
                Extents3d ext;
                try { ext = e.GeometricExtents; } catch (Autodesk.AutoCAD.Runtime.Exception) { continue; }
                foreach (var v in views)
                {
                    var line = (SampleLine)v.ParentEntityId.GetObject(OpenMode.ForRead);
                    if (!Crosses(line.Vertices.First(), line.Vertices.Last(), ext, 1e-3) || v.ProjectedObjectIds.Contains(id)) continue;
                    v.ProjectedObjectIds.Add(id);
                    n++;
                }
            }
            ed.WriteMessage("\n" + n + " projection(s) into " + views.Count + " section view(s).\n");
        }

        /// <summary>Whether the segment a-b meets the plan rectangle of the extents (grown by tol): clipped against each slab.</summary>
        static bool Crosses(Point2d a, Point2d b, Extents3d ext, double tol)
        {
            double t0 = 0, t1 = 1;
            double[] p = { a.X, a.Y }, d = { b.X - a.X, b.Y - a.Y };
            double[] lo = { ext.MinPoint.X - tol, ext.MinPoint.Y - tol }, hi = { ext.MaxPoint.X + tol, ext.MaxPoint.Y + tol };
            for (int k = 0; k < 2; k++)
            {
                if (Math.Abs(d[k]) < 1e-15) { if (p[k] < lo[k] || p[k] > hi[k]) return false; continue; }
                double u = (lo[k] - p[k]) / d[k], w = (hi[k] - p[k]) / d[k];
                t0 = Math.Max(t0, Math.Min(u, w)); t1 = Math.Min(t1, Math.Max(u, w));
                if (t0 > t1) return false;
            }
            return true;
        }
    }
}
