// The host's commands that 005 sends and whose results it reads: -POINTCLOUDATTACH (attach an "x y z" text
// file as a point cloud), AeccSurfaceFromPointCloud (a TIN surface from the attached point clouds),
// -CreatePointOnGrid (COGO points on a grid over the selected surface, where it has an elevation),
// ISOLATEOBJECTS (show only the selected objects), 3DPOLY and CIRCLE (draw them), and -VISUALSTYLES (its
// answers are read and nothing else is done).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using Entity = Autodesk.AutoCAD.DatabaseServices.Entity;

namespace AcadHost
{
    public static class SurfaceCommands
    {
        static Document Doc => Application.DocumentManager.MdiActiveDocument;
        static void Say(string s) => Doc.Editor.WriteMessage(s + "\n");
        /// <summary>The answer to a prompt; null when cancelled.</summary>
        static string Ask(string prompt)
        {
            var r = Doc.Editor.GetString(new PromptStringOptions(prompt) { AllowSpaces = true });
            return r.Status == PromptStatus.OK ? r.StringResult.Trim() : null;
        }
        /// <summary>
        /// Only typed "x,y" or "x,y,z" text is read here, with z 0 when it is left out, while
        /// AutoCAD's point prompts also take picked points and relative "@" or polar input.
        /// </summary>
        static bool TryPoint(string s, out Point3d p)
        {
            p = Point3d.Origin;
            var v = (s ?? "").Split(',');
            if (v.Length < 2 || v.Length > 3) return false;
            var d = new double[3];
            for (int i = 0; i < v.Length; i++) if (!double.TryParse(v[i].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out d[i])) return false;
            p = new Point3d(d[0], d[1], d[2]); return true;
        }
        static double Number(string s, double dflt) => string.IsNullOrEmpty(s) ? dflt : double.Parse(s, CultureInfo.InvariantCulture);
        static BlockTableRecord ModelSpace(Database db) => (BlockTableRecord)((BlockTable)db.BlockTableId.GetObject(OpenMode.ForRead))[BlockTableRecord.ModelSpace].GetObject(OpenMode.ForWrite);
        static List<ObjectId> Implied() { var r = Doc.Editor.SelectImplied(); return r.Status == PromptStatus.OK ? r.Value.GetObjectIds().ToList() : new List<ObjectId>(); }

        [CommandMethod("-POINTCLOUDATTACH")]
        public static void PointCloudAttach()
        {
            var path = Ask("\nPath to point cloud file: ");
            if (path == null) return;
            path = path.Trim('"');
            if (!File.Exists(path)) { Say("Point cloud file not found: " + path); return; }
            var at = Ask("Specify insertion point <0,0,0>: ");
            Point3d loc = Point3d.Origin;
            if (!string.IsNullOrEmpty(at) && !TryPoint(at, out loc)) { Say("Invalid point."); return; }
            var pc = new PointCloudEx { FileName = Path.GetFullPath(path), Location = loc, Scale = Number(Ask("Specify scale factor <1>: "), 1) };
            pc.Rotation = Number(Ask("Specify rotation angle <0>: "), 0) * Math.PI / 180;
            ModelSpace(Doc.Database).AppendEntity(pc);
            Say("Point cloud " + Path.GetFileName(path) + " attached: " + pc.GetPoints().Count + " points");
        }

        [CommandMethod("AECCSURFACEFROMPOINTCLOUD")]
        public static void SurfaceFromPointCloud()
        {
            var db = Doc.Database;
            var clouds = Implied().Select(id => id.GetObject(OpenMode.ForRead)).OfType<PointCloudEx>().ToList();
            if (clouds.Count == 0) clouds = db.AllObjects.OfType<PointCloudEx>().Where(c => !c.IsErased).ToList();
            if (clouds.Count == 0) { Say("No point cloud in the drawing."); return; }
            int n = 1; while (db.AllObjects.OfType<Autodesk.Civil.DatabaseServices.Surface>().Any(s => !s.IsErased && s.Name == "点群サーフェス" + n)) n++;
            var name = Ask("Surface name <点群サーフェス" + n + ">: ");
            if (name == null) return;
            if (name.Length == 0) name = "点群サーフェス" + n;
            var id2 = TinSurface.Create(db, name);
            var tin = (TinSurface)id2.GetObject(OpenMode.ForWrite);
            tin.AddVertices(new Point3dCollection(clouds.SelectMany(c => c.GetPoints()).ToArray()));
            Say("TIN surface \"" + name + "\" from " + clouds.Count + " point cloud(s): " + tin.Points.Count + " points, " + tin.Triangles.Count + " triangles");
        }

        /// <summary>Per grid: start point, rotation, X and Y spacing, end point; then whether another grid follows.
        /// A point is made at each grid node from start to end where the selected surface has an elevation.</summary>
        [CommandMethod("-CREATEPOINTONGRID")]
        public static void CreatePointOnGrid()
        {
            var surface = Implied().Select(id => id.GetObject(OpenMode.ForRead)).OfType<Autodesk.Civil.DatabaseServices.Surface>().FirstOrDefault();
            if (surface == null) { Say("Select a surface first."); return; }
            var points = CivilDocument.GetCivilDocument(Doc.Database).CogoPoints;
            while (true)
            {
                if (!TryPoint(Ask("Start point: "), out var start)) return;
                double rot = Number(Ask("Rotation angle <0>: "), 0) * Math.PI / 180;
                double dx = Number(Ask("X spacing: "), 0), dy = Number(Ask("Y spacing: "), 0);
                if (!TryPoint(Ask("End point: "), out var end)) return;
                int made = 0;
                if (dx > 0 && dy > 0)
                {
                    var m = Matrix3d.Rotation(rot, Vector3d.ZAxis, start);
                    var local = end.TransformBy(m.Inverse());
                    for (int j = 0; start.Y + j * dy <= local.Y + 1e-9; j++)
                        for (int i = 0; start.X + i * dx <= local.X + 1e-9; i++)
                        {
                            var p = new Point3d(start.X + i * dx, start.Y + j * dy, 0).TransformBy(m);
                            double z;
                            try { z = surface.FindElevationAtXY(p.X, p.Y); } catch (InvalidOperationException) { continue; }
                            points.Add(new Point3d(p.X, p.Y, z), true);
                            made++;
                        }
                }
                Say(made + " points created on surface \"" + surface.Name + "\"");
                var more = Ask("Another grid? [Yes/No] <No>: ");
                if (more == null || !more.StartsWith("y", StringComparison.OrdinalIgnoreCase)) return;
            }
        }

        /// <summary>
        /// When nothing is selected beforehand this stub only reports it, while AutoCAD's
        /// ISOLATEOBJECTS asks for objects to isolate.
        /// </summary>
        [CommandMethod("ISOLATEOBJECTS")]
        public static void IsolateObjects()
        {
            var keep = new HashSet<ObjectId>(Implied());
            if (keep.Count == 0) { Say("Nothing selected."); return; }
            foreach (ObjectId id in ModelSpace(Doc.Database)) ((Entity)id.GetObject(OpenMode.ForWrite)).Visible = keep.Contains(id);
            Say(keep.Count + " object(s) isolated");
        }

        [CommandMethod("3DPOLY")]
        public static void ThreeDPoly()
        {
            // Any answer that is not a point, Undo included, ends the input here, while AutoCAD's
            // 3DPOLY removes the last vertex on Undo and also offers a Close option.
            var pts = new Point3dCollection();
            while (TryPoint(Ask(pts.Count == 0 ? "Specify start point of polyline: " : "Specify endpoint of line or [Undo]: "), out var p)) pts.Add(p);
            if (pts.Count < 2) return;
            ModelSpace(Doc.Database).AppendEntity(new Polyline3d(Poly3dType.SimplePoly, pts, false));
            Say("3D polyline of " + pts.Count + " vertices");
        }

        [CommandMethod("CIRCLE")]
        public static void Circle()
        {
            // Only a center and a radius are asked for, unlike AutoCAD's CIRCLE, which also offers
            // 3P, 2P, Ttr and a Diameter option.
            if (!TryPoint(Ask("Specify center point for circle: "), out var c)) return;
            var r = Ask("Specify radius of circle: ");
            if (string.IsNullOrEmpty(r)) return;
            ModelSpace(Doc.Database).AppendEntity(new Circle(c, Vector3d.ZAxis, Number(r, 0)));
        }

        [CommandMethod("-VISUALSTYLES")]
        public static void VisualStyles()
        {
            var option = Ask("Enter an option [set Current/Saveas/Rename/Delete/?]: ");
            if (option == null) return;
            var name = Ask("Enter an option or visual style name: ");
            Say("Visual style " + option + " " + name);
        }
    }
}
