// Stand-in for Autodesk.AutoCAD.ApplicationServices.DocumentExtension (AcMgd): CapturePreviewImage gives a
// plain bitmap of the drawing: model space drawn through WorldDraw, fitted to the image, on black.
using System;
using System.Drawing;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.GraphicsInterface;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public static class DocumentExtension
    {
        /// <summary>
        /// AutoCAD captures the document's view as displayed. Here only the visible entities of the
        /// current space, as recorded by WorldDraw, are drawn as lines, filled polygons and
        /// circles.
        /// </summary>
        public static Bitmap CapturePreviewImage(this Document doc, uint width, uint height)
        {
            var bmp = new Bitmap((int)Math.Max(1, width), (int)Math.Max(1, height));
            var prims = new System.Collections.Generic.List<Primitive>();
            var ms = (BlockTableRecord)doc.Database.CurrentSpaceId.GetObject(OpenMode.ForRead);
            foreach (ObjectId id in ms)
            {
                var e = (Entity)id.GetObject(OpenMode.ForRead);
                if (!e.Visible) continue;
                var wd = new RecordingWorldDraw();
                e.WorldDraw(wd);
                prims.AddRange(wd.Primitives);
            }
            using (var g = Graphics.FromImage(bmp))
            {
                g.Clear(System.Drawing.Color.Black);
                var pts = prims.SelectMany(p => p.Points).ToList();
                if (pts.Count == 0) return bmp;
                double minX = pts.Min(p => p.X), minY = pts.Min(p => p.Y), w = Math.Max(pts.Max(p => p.X) - minX, 1e-9), h = Math.Max(pts.Max(p => p.Y) - minY, 1e-9);
                double s = Math.Min((bmp.Width - 1) / w, (bmp.Height - 1) / h);
                PointF P(Geometry.Point3d p) => new PointF((float)((p.X - minX) * s), (float)(bmp.Height - 1 - (p.Y - minY) * s));
                foreach (var p in prims)
                {
                    var c = Colors.Color.FromColorIndex(Colors.ColorMethod.ByAci, p.Color <= 0 || p.Color > 255 ? (short)7 : p.Color);
                    var col = Aci(c.ColorIndex);
                    var xy = p.Points.Select(P).ToArray();
                    if (p.Kind == "polygon" && xy.Length > 2) using (var b = new SolidBrush(col)) g.FillPolygon(b, xy);
                    else if (p.Kind == "circle" && xy.Length > 0) using (var pen = new Pen(col)) g.DrawEllipse(pen, xy[0].X - (float)(p.Radius * s), xy[0].Y - (float)(p.Radius * s), (float)(2 * p.Radius * s), (float)(2 * p.Radius * s));
                    else if (xy.Length > 1) using (var pen = new Pen(col)) g.DrawLines(pen, xy);
                }
            }
            return bmp;
        }
        /// <summary>The screen colour of an AutoCAD colour index (the seven standard ones; others grey by index).</summary>
        static System.Drawing.Color Aci(short i)
        {
            switch (i)
            {
                case 1: return System.Drawing.Color.Red; case 2: return System.Drawing.Color.Yellow; case 3: return System.Drawing.Color.Lime;
                case 4: return System.Drawing.Color.Cyan; case 5: return System.Drawing.Color.Blue; case 6: return System.Drawing.Color.Magenta;
                case 7: return System.Drawing.Color.White;
                default: int v = 64 + (i * 37) % 192; return System.Drawing.Color.FromArgb(v, (v * 3) % 256, 255 - v);
            }
        }
    }
}
