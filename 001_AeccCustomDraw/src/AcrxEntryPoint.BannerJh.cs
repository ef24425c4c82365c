/*
 * Produces scale annotations for a Civil 3D profile view. drawtriangle writes a small
 * right-triangle scale marker, with ratio text, into the active drawing's model space inside a
 * committed transaction. drawbanner1 runs during WorldDraw and draws transient vertical lines
 * through the start and end points of the vertical curves of finished-ground profiles. Both rely
 * on class members defined elsewhere: processscale sizes the triangle and text, dimscale supplies
 * the base ratio, and getBackSta1, getBackSta and IsCustomDraw_LabelSet map stations and decide
 * whether an override is drawn. drawtriangle creates persistent database entities, whereas
 * drawbanner1's lines are disposed right after drawing and never added to the database.
 */
using Autodesk.AutoCAD.DatabaseServices;
using System;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AECC.Interop.Land;

namespace AeccCustomDraw
{
    public partial class AcrxEntryPoint : DrawableOverrule
    {
        /// <summary>
        /// Draws a right triangle whose right-angle corner is at rightpos and whose legs run up and
        /// to the left. The horizontal ratio is labelled below it and the vertical ratio beside the
        /// vertical leg. flag 0 and flag 1 differ only in leg sizes and an extra "S" label; any
        /// other flag value adds nothing but still commits the empty transaction.
        /// </summary>
        private void drawtriangle(Point3d rightpos, double vectscale, int flag, double txtheight, int axiscolor, string axislayer)
        {
            Database tdb = Application.DocumentManager.MdiActiveDocument.Database;
            // The transaction must be committed at the end; disposing it uncommitted would abort
            // it and discard every appended entity.
            using(Transaction tran = tdb.TransactionManager.StartTransaction())
            {
                if (flag == 0)//横向尺寸终端图
                {
                    // Leg lengths pass through processscale, so the triangle grows with the
                    // drawing scale; in this variant the vertical leg (30) is longer than the
                    // horizontal one (20).
                    double width = processscale(20);
                    double height = processscale(30);
                    Point3d p1 = rightpos;
                    Point3d p2 = new Point3d(p1.X, p1.Y + height, p1.Z);
                    // p1 is the right-angle corner, p2 the top of the vertical leg, p3 the left
                    // end of the horizontal leg.
                    Point3d p3 = new Point3d(p1.X - width, p1.Y, p1.Z);

                    Line l1 = new Line(p1, p2);
                    Line l2 = new Line(p2, p3);
                    Line l3 = new Line(p3, p1);
                    l1.ColorIndex = axiscolor;
                    l2.ColorIndex = axiscolor;
                    l3.ColorIndex = axiscolor;
                    l1.Layer = axislayer;
                    l2.Layer = axislayer;
                    l3.Layer = axislayer;
                    var blockid = tdb.BlockTableId;
                    // Model space is looked up by name from the block table opened read-only, then
                    // opened for write because entities are appended to it.
                    blockid = (blockid.GetObject(OpenMode.ForRead) as BlockTable)[BlockTableRecord.ModelSpace];
                    var modelspace = blockid.GetObject(OpenMode.ForWrite) as BlockTableRecord;
                    // Each entity is appended to model space before AddNewlyCreatedDBObject
                    // registers it with the transaction; both steps are needed for the new object
                    // to be kept on commit.
                    modelspace.AppendEntity(l1);
                    modelspace.AppendEntity(l2);
                    modelspace.AppendEntity(l3);
                    tran.AddNewlyCreatedDBObject(l1, true);
                    tran.AddNewlyCreatedDBObject(l2, true);
                    tran.AddNewlyCreatedDBObject(l3, true);

                    // In string.Format the doubled braces become literal braces, giving MText
                    // contents such as {\fStandard;1:500}, which applies the Standard font to the
                    // enclosed text.
                    string format = "{{\\fStandard;{0}}}";
                    // The horizontal ratio comes from dimscale alone, while the vertical one
                    // divides it by vectscale: with dimscale 0.5 and vectscale 10 the labels read
                    // 1:500 and 1:50. A vectscale of zero yields an infinite ratio in the second
                    // label.
                    string strraw = string.Format("{0}", dimscale * 1000);
                    string str = string.Format("1:{0}", strraw);
                    strraw = string.Format("{0}", dimscale * 1000 / vectscale);
                    string str2 = string.Format("1:{0}", strraw);
                    MText text1 = new MText();
                    // The horizontal label is centred under the horizontal leg with TopCenter
                    // attachment, so it hangs below the line; the 0.1 offset uses the unscaled
                    // txtheight, while the text height itself goes through processscale.
                    text1.Location = new Point3d((p1.X + p3.X) / 2, p1.Y - txtheight * 0.1, p1.Z);
                    text1.TextHeight = processscale(txtheight);
                    text1.Rotation = 0.0;
                    text1.Contents = string.Format(format, str);
                    text1.Attachment = AttachmentPoint.TopCenter;
                    text1.Layer = axislayer;
                    text1.ColorIndex = (ushort)axiscolor;

                    MText text2 = new MText();
                    text2.Location = new Point3d(p1.X + txtheight * 0.1, (p1.Y + p2.Y) / 2, p1.Z);
                    text2.TextHeight = processscale(txtheight);
                    // A quarter-turn rotation runs the vertical label upward alongside the
                    // vertical leg, offset to its right.
                    text2.Rotation = 0.5 * Math.PI;
                    text2.Contents = string.Format(format, str2);
                    text2.Attachment = AttachmentPoint.TopCenter;
                    text2.Layer = axislayer;
                    text2.ColorIndex = (ushort)axiscolor;
                    modelspace.AppendEntity(text1);
                    modelspace.AppendEntity(text2);
                    tran.AddNewlyCreatedDBObject(text1, true);
                    tran.AddNewlyCreatedDBObject(text2, true);
                }
                else if (flag == 1)//纵向尺寸终端图
                {
                    // In this variant the vertical leg (15) is shorter than the horizontal one
                    // (20).
                    double height = processscale(15);
                    double width = processscale(20);
                    // rp copies rightpos as the right-angle corner; p1 is the top of the vertical
                    // leg and p2 the left end of the horizontal leg.
                    Point3d rp = new Point3d(rightpos.X, rightpos.Y, rightpos.Z);
                    Point3d p1 = new Point3d(rp.X, rp.Y + height, rp.Z);
                    Point3d p2 = new Point3d(p1.X - width, rp.Y, rp.Z);

                    Line l1 = new Line(rp, p1);
                    Line l2 = new Line(p1, p2);
                    Line l3 = new Line(p2, rp);
                    l1.ColorIndex = axiscolor;
                    l2.ColorIndex = axiscolor;
                    l3.ColorIndex = axiscolor;
                    l1.Layer = axislayer;
                    l2.Layer = axislayer;
                    l3.Layer = axislayer;
                    var blockid = tdb.BlockTableId;
                    blockid = (blockid.GetObject(OpenMode.ForRead) as BlockTable)[BlockTableRecord.ModelSpace];
                    var modelspace = blockid.GetObject(OpenMode.ForWrite) as BlockTableRecord;
                    modelspace.AppendEntity(l1);
                    modelspace.AppendEntity(l2);
                    modelspace.AppendEntity(l3);
                    tran.AddNewlyCreatedDBObject(l1, true);
                    tran.AddNewlyCreatedDBObject(l2, true);
                    tran.AddNewlyCreatedDBObject(l3, true);

                    string format = "{{\\fStandard;{0}}}";
                    string strraw = string.Format("{0}", dimscale * 1000);
                    string str = string.Format("1:{0}", strraw);
                    strraw = string.Format("{0}", dimscale * 1000 / vectscale);
                    string str2 = string.Format("1:{0}", strraw);
                    MText text1 = new MText();
                    text1.Location = new Point3d((rp.X + p2.X) / 2, rp.Y - txtheight * 0.1, rp.Z);
                    text1.TextHeight = processscale(txtheight);
                    text1.Rotation = 0.0;
                    text1.Contents = string.Format(format, str);
                    text1.Attachment = AttachmentPoint.TopCenter;
                    text1.Layer = axislayer;
                    text1.ColorIndex = (ushort)axiscolor;

                    MText text2 = new MText();
                    text2.Location = new Point3d(rp.X + txtheight * 0.1, (rp.Y + p1.Y) / 2, rp.Z);
                    text2.TextHeight = processscale(txtheight);
                    text2.Rotation = 0.5 * Math.PI;
                    text2.Contents = string.Format(format, str2);
                    text2.Attachment = AttachmentPoint.TopCenter;
                    text2.Layer = axislayer;
                    text2.ColorIndex = (ushort)axiscolor;

                    MText text3 = new MText();
                    // The "S" label sits at the hypotenuse midpoint, nudged up and left, with
                    // BottomRight attachment so the text extends away from the triangle.
                    text3.Location = new Point3d((p1.X + p2.X) / 2 - txtheight * 0.1, (p1.Y + p2.Y) / 2 + txtheight * 0.1, p1.Z);
                    text3.TextHeight = processscale(txtheight);
                    text3.Rotation = 0;
                    text3.Contents = string.Format(format, "S");
                    text3.Attachment = AttachmentPoint.BottomRight;
                    text3.Layer = axislayer;
                    text3.ColorIndex = (ushort)axiscolor;

                    modelspace.AppendEntity(text1);
                    modelspace.AppendEntity(text2);
                    modelspace.AppendEntity(text3);
                    tran.AddNewlyCreatedDBObject(text1, true);
                    tran.AddNewlyCreatedDBObject(text2, true);
                    tran.AddNewlyCreatedDBObject(text3, true);
                }
                // Commit runs for every flag value, including ones that draw nothing.
                tran.Commit();
            }
        }
        /// <summary>
        /// Draws, through the WorldDraw geometry, a vertical line from each begin and end point of
        /// the parabolic, circular and asymmetric vertical curves of finished-ground profiles down
        /// to the base line at startpoint.Y. Horizontal positions are station offsets from the view
        /// start at 1:1; vertical positions are the elevation above the view minimum multiplied by
        /// vecscale.
        /// </summary>
        private void drawbanner1(IAeccProfileView profileView, double vecscale, ref Point3d Apa, bool Is2009, WorldDraw wd)
        {
            IAeccProfileView pv = profileView;
            double num, num2, xx, dis;
            Point3d startpoint = Apa;
            IAeccAlignment alignment = pv.Parent;
            IAeccStationEquations stationequations = alignment.StationEquations;
            // dis is the elevation that maps to startpoint.Y, the bottom of the view.
            dis = pv.ElevationMin;
            num = pv.StationStart;
            num2 = pv.StationEnd;
            // The view's start and end stations are converted through getBackSta1 and getBackSta;
            // xx keeps the converted start as the x origin and numEnd keeps the converted end so
            // the window can be reset for each profile.
            num = getBackSta1(num, ref stationequations);
            num2 = getBackSta(num2, ref stationequations);
            xx = num;
            double numEnd = num2;
            // With Is2009 the x origin is taken from where the converted start station lies in the
            // view, keeping Apa's Y and Z.
            if (Is2009)
            {
                profileView.FindXYAtStationAndElevation(num, 0, out double x, out _, out object _);
                startpoint = new Point3d(x, Apa.Y, Apa.Z);
            }



            IAeccProfiles pfs = alignment.Profiles;
            int c = 0;
            int pfscount = pfs.Count;
            // The method returns without drawing unless at least one finished-ground profile of
            // the alignment is visible.
            for (int k = 0; k < pfscount; k++)
            {
                AeccProfile pf = pfs.Item(k);
                AeccProfileType pft = pf.Type;
                bool isVisible = pf.Visible;
                if (pft == AeccProfileType.aeccFinishedGround && isVisible)
                {
                    c = 1;
                    break;
                }
            }
            if (c == 0)
            {
                return;
            }
            double num0 = num;
            double num_0 = num2;
            IAeccProfileOverrides pos = pv.Overrides;
            int poscount = 0;
            poscount = pos.Count;
            int t = 0;
            // Every finished-ground profile is considered here, visible or not; whether it is
            // drawn depends only on the view's override for it.
            for (int j = 0; j < pfscount; j++)
            { 
                IAeccProfile pf = pfs.Item(j);
                if (pf.Type != AeccProfileType.aeccFinishedGround )
                {
                    continue;
                }
                IAeccProfilePVIs pvis;

                bool isDrawn = false;
                t = 0;
                // The first override whose Profile equals pf decides. It draws when Draw is set
                // and, with Is2009, when IsCustomDraw_LabelSet also agrees; a profile with no
                // matching override stays undrawn.
                for (; t < poscount; t++)
                {
                    IAeccProfileOverride po = pos.Item(t);
                    if(po.Profile == pf)
                    {
                        if (!po.Draw || (Is2009&&!IsCustomDraw_LabelSet(po)))
                        {
                            break;
                        }
                        else
                        {
                            isDrawn = true;
                            break;
                        }
                    }
                }
                if (!isDrawn)
                {
                    continue;
                }
                int cr = 256;
                string layer = string.Empty;
                _ = string.Empty;
                // Colour and layer come from the profile style's 2D line-extension display style
                // and are applied to every line drawn for this profile.
                AeccDisplayStyle pfdisp = pf.Style.LineExtensionDisplayStyle2d;
                layer = pfdisp.Layer;
                cr = pfdisp.Color;
                pvis = pf.PVIs;
                int count = pvis.Count;


                // num0 and num_0 hold the current profile's station range, and num and num2 are
                // clamped into it below. The window is reset to the view's range for each
                // profile, so earlier profiles do not narrow it.
                num = xx;
                num2 = numEnd;
                num0 = pf.StartingStation;
                num_0 = pf.EndingStation;
                int item = -1;
                for (int i = 0; i < count; i++)
                {
                    IAeccProfilePVI profilepvi = pvis.Item(i);
                    // Only curve PVIs yield lines; tangent points are skipped, and any curve type
                    // other than parabola, arc and asymmetric is skipped too.
                    if (!(profilepvi is IAeccProfilePVICurve))
                    {
                        continue;
                    }
                    IAeccProfilePVICurve profilepvicurve = (IAeccProfilePVICurve)profilepvi;
                    if (profilepvicurve == null)
                    {
                        continue;
                    }
                    AeccProfilePVICurveType entityType = profilepvicurve.EntityType;
                    double endSta;
                    double beginSta;
                    double beginElv;
                    double endElv;
                    if (entityType == AeccProfilePVICurveType.aeccParabola)
                    {
                        IAeccProfilePVICurveParabolic profilepvicurveParabolic = (IAeccProfilePVICurveParabolic)profilepvicurve;
                        beginSta = profilepvicurveParabolic.BeginStation;
                        endSta = profilepvicurveParabolic.EndStation;
                        beginElv = profilepvicurveParabolic.BeginElevation;
                        endElv = profilepvicurveParabolic.EndElevation;
                        _ = profilepvicurveParabolic.GradeIn;
                        _ = profilepvicurveParabolic.GradeOut;
                        _ = profilepvicurveParabolic.Radius;
                    }
                    else if(entityType == AeccProfilePVICurveType.aeccProfileArc)
                    {
                        IAeccProfilePVICurveCircular profilepvicurveCircular = (IAeccProfilePVICurveCircular)profilepvicurve;
                        beginSta = profilepvicurveCircular.BeginStation;
                        endSta = profilepvicurveCircular.EndStation;
                        beginElv = profilepvicurveCircular.BeginElevation;
                        endElv = profilepvicurveCircular.EndElevation;
                        _ = profilepvicurveCircular.GradeIn;
                        _ = profilepvicurveCircular.GradeOut;
                        _ = profilepvicurveCircular.Radius;
                    }
                    else if (entityType == AeccProfilePVICurveType.aeccAsymmetric)
                    {
                        IAeccProfilePVICurveAsymmetric profilepvicurveAsymmetric = (IAeccProfilePVICurveAsymmetric)profilepvicurve;
                        beginSta = profilepvicurveAsymmetric.BeginStation;
                        endSta = profilepvicurveAsymmetric.EndStation;
                        beginElv = profilepvicurveAsymmetric.BeginElevation;
                        endElv = profilepvicurveAsymmetric.EndElevation;
                        _ = profilepvicurveAsymmetric.GradeIn;
                        _ = profilepvicurveAsymmetric.GradeOut;
                        _ = profilepvicurveAsymmetric.VerticalLength1;
                    }
                    else
                    {
                        continue;
                    }
                    // Clamping the window to the profile's own stations keeps lines from being
                    // drawn where the view extends past the profile.
                    if (num < num0)
                    {
                        num = num0;
                    }
                    if (num2 > num_0)
                    {
                        num2 = num_0;
                    }
                    item++;
                    _ = profilepvi.Station;
                    _ = profilepvi.Elevation;
                    
                    // The begin test excludes num2 while the end test includes it, so a curve
                    // starting exactly at the window end draws nothing for its begin point, but
                    // one ending there is drawn. Example: xx 100, startpoint (5000, 1000), dis 20,
                    // vecscale 10, beginSta 150 and beginElv 25 give a line from (5050, 1050) to
                    // (5050, 1000).
                    if (beginSta >= num && beginSta < num2)
                    {
                        Point3d lst = new Point3d(beginSta - xx + startpoint.X, (beginElv - dis) * vecscale + startpoint.Y, 0);
                        Point3d lend = new Point3d(lst.X, 0 + startpoint.Y, 0);
                        Line l1 = new Line(lst, lend);
                        l1.ColorIndex = cr;
                        l1.Layer = layer;
                        // The line is only drawn into the viewport and disposed right away; it
                        // never enters the database.
                        wd.Geometry.Draw(l1);
                        l1.Dispose();
                    }
                    if (endSta >= num && endSta <= num2)
                    {
                        Point3d lst = new Point3d(endSta - xx + startpoint.X, (endElv - dis) * vecscale + startpoint.Y, 0);
                        Point3d lend = new Point3d(lst.X, 0 + startpoint.Y, 0);
                        Line l1 = new Line(lst, lend);
                        l1.ColorIndex = cr;
                        l1.Layer = layer;
                        wd.Geometry.Draw(l1);
                        l1.Dispose();
                    }
                }
                    
            }
            
        }
    }
}
