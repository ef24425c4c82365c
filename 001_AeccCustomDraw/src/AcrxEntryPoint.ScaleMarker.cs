/*
 * Computes band heights and draws the profile view's scale marker on screen. GetBandStyleHeight
 * reads a band item's style through the caller's transaction and converts its height with
 * processunits. drawscaleobj builds a right triangle at rightpos with labels for the horizontal
 * and vertical scales, which come from the shared dimscale field and vectscale. It draws each line
 * and text through the WorldDraw geometry, then disposes the temporary entity because none is
 * added to a database.
 */
using System;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.DatabaseServices.Styles;

namespace AeccCustomDraw
{
    public partial class AcrxEntryPoint : DrawableOverrule
    {
        /// <summary>
        /// The drawn height of one bottom band: its band style's height in the units the band
        /// drawers use (processunits), read through the given transaction.
        /// </summary>
        private double GetBandStyleHeight(Transaction tr, ProfileViewBandItem item)
        {
            BandStyle style = (BandStyle)tr.GetObject(item.BandStyleId, OpenMode.ForRead);
            return processunits(style.Height);
        }

        /// <summary>
        /// The on-screen twin of drawtriangle: the same scale-marker triangle and ratio labels,
        /// drawn through the WorldDraw instead of being added to model space. size is the marker
        /// size the banner passes; the triangle takes drawtriangle's sizes for the flag.
        /// </summary>
        private void drawscaleobj(Point3d rightpos, double size, double vectscale, int flag, double txtheight, int axiscolor, string axislayer, Drawable drawable, WorldDraw wd)
        {
            // flag selects the vertical leg: 30 scaled units for 0 and 15 for 1. The horizontal
            // leg is 20 either way, and any other flag returns before anything is drawn.
            Point3d p1, p2, p3;
            if (flag == 0)
            {
                p1 = rightpos;
                p2 = new Point3d(p1.X, p1.Y + processscale(30), p1.Z);
                p3 = new Point3d(p1.X - processscale(20), p1.Y, p1.Z);
            }
            else if (flag == 1)
            {
                p1 = rightpos;
                p2 = new Point3d(p1.X, p1.Y + processscale(15), p1.Z);
                p3 = new Point3d(p1.X - processscale(20), p1.Y, p1.Z);
            }
            else
            {
                return;
            }
            // The edges run p1→p2→p3→p1, so p1 at rightpos is the right-angle corner. Each Line is
            // disposed right after Draw because it is only a temporary for display.
            Line[] lines = { new Line(p1, p2), new Line(p2, p3), new Line(p3, p1) };
            foreach (Line l in lines)
            {
                l.ColorIndex = axiscolor;
                l.Layer = axislayer;
                wd.Geometry.Draw(l);
                l.Dispose();
            }

            // Doubled braces are literal braces in string.Format, so each label becomes an MText
            // group {\fStandard;...} that uses the Standard font.
            string format = "{{\\fStandard;{0}}}";
            // The horizontal label is 1:(dimscale*1000) and the vertical label divides that by
            // vectscale. With dimscale 1 and vectscale 10 they read 1:1000 and 1:100.
            string str = string.Format("1:{0}", string.Format("{0}", dimscale * 1000));
            string str2 = string.Format("1:{0}", string.Format("{0}", dimscale * 1000 / vectscale));
            MText text1 = new MText();
            // Centred below the horizontal leg and hung from its top centre.
            text1.Location = new Point3d((p1.X + p3.X) / 2, p1.Y - txtheight * 0.1, p1.Z);
            text1.TextHeight = processscale(txtheight);
            text1.Rotation = 0.0;
            text1.Contents = string.Format(format, str);
            text1.Attachment = AttachmentPoint.TopCenter;
            text1.Layer = axislayer;
            text1.ColorIndex = (ushort)axiscolor;
            wd.Geometry.Draw(text1);
            text1.Dispose();

            MText text2 = new MText();
            text2.Location = new Point3d(p1.X + txtheight * 0.1, (p1.Y + p2.Y) / 2, p1.Z);
            text2.TextHeight = processscale(txtheight);
            // Turned a quarter turn and placed just right of the vertical leg at its midpoint.
            text2.Rotation = 0.5 * Math.PI;
            text2.Contents = string.Format(format, str2);
            text2.Attachment = AttachmentPoint.TopCenter;
            text2.Layer = axislayer;
            text2.ColorIndex = (ushort)axiscolor;
            wd.Geometry.Draw(text2);
            text2.Dispose();

            // Only the flag-1 triangle gets an "S" at the hypotenuse midpoint. It is attached
            // bottom-right, so the text sits above and left of the slope.
            if (flag == 1)
            {
                MText text3 = new MText();
                text3.Location = new Point3d((p2.X + p3.X) / 2 - txtheight * 0.1, (p2.Y + p3.Y) / 2 + txtheight * 0.1, p1.Z);
                text3.TextHeight = processscale(txtheight);
                text3.Rotation = 0;
                text3.Contents = string.Format(format, "S");
                text3.Attachment = AttachmentPoint.BottomRight;
                text3.Layer = axislayer;
                text3.ColorIndex = (ushort)axiscolor;
                wd.Geometry.Draw(text3);
                text3.Dispose();
            }
        }
    }
}
