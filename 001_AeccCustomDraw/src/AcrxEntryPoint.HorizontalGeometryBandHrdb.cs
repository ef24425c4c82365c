/*
 * Draws a curvature band for a horizontal alignment into a profile view band through a WorldDraw.
 * The alignment is drawn as a baseline at mid-band height. Each circular arc becomes a flat line
 * offset from that baseline by a scale divided by its radius. Each spiral becomes a sloped ramp
 * between the baseline and that offset. DrawHeimen2 maps station to X one-to-one from the view's
 * start station and clips every element to the view's station range. It labels arcs with IP data
 * and BC/EC stations, and spirals with A, L and KA/KE stations. A first pass over the alignment
 * entities fixes one shared offset scale, and a second pass draws. Band text height and number
 * format are read from and written back to the passed AcrxEntryPoint.
 */
using System;
using Autodesk.AECC.Interop.Land;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.GraphicsInterface;
using AeccCustomDraw.Logic;

namespace AeccCustomDraw
{
    public partial class AcrxEntryPoint : DrawableOverrule
    {
        /// <summary>
        /// Entities are visited in collection order, so the IP numbers written on the band follow
        /// that order. The acrxEntryPoint argument supplies the station helpers, the band style
        /// lookups and the shared text height. Is2009 chooses how the band's left edge X is found.
        /// All geometry is drawn as temporary Line objects and CMText labels through wd, and
        /// nothing is added to the drawing database here.
        /// </summary>
        private static void DrawHeimen2(AeccDisplayOrientation viewMode, IAeccProfileView profileView, int nBandIndex, Point3d varOriginBand, string titletxt, bool Is2009, WorldDraw wd, AcrxEntryPoint acrxEntryPoint)
        {
            IAeccProfileView _profileView = profileView;
            // The alignment is the view's parent, and its station equations are passed by
            // reference to every station conversion below: first for the view limits, then for
            // each printed station.
            IAeccAlignment _alignment = _profileView.Parent;
            IAeccStationEquations neweqs = _alignment.StationEquations;

            // This is only an initial value; it is overwritten from the styled band height before
            // any line or offset uses it.
            double travno = 50.0;
            double ss = 0.0, se = 0.0;
            // ss and se are the view's first and last stations. Everything drawn is clipped to
            // this range, and each X is measured from ss.
            ss = _profileView.StationStart;
            se = _profileView.StationEnd;
            acrxEntryPoint.getBackSta(se, ref neweqs, false);
            acrxEntryPoint.getBackSta1(ss, ref neweqs, false);
            // The limits used for clipping are the return values of getBackSta1 and getBackSta,
            // applied to the view's stations with the alignment's station equations. Entity
            // stations below are compared with these two values directly.
            ss = acrxEntryPoint.getBackSta1(ss, ref neweqs);
            se = acrxEntryPoint.getBackSta(se, ref neweqs);

            Point3d varOriginBand2 = varOriginBand;
            AeccProfileViewBandSetItem myBandSetItem = _profileView.BandSet.Item(nBandIndex);
            double myBandHeight = 0.0;
            // processunits turns this style height into travno. Half of travno is the baseline
            // height inside the band, and 0.45 of it bounds the curve offsets chosen by the first
            // pass below.
            myBandHeight = myBandSetItem.BandStyle.Height;


            //这里追加一个控制中线带高度的语句
            travno = acrxEntryPoint.processunits(myBandHeight);

            //读取用到的显示属性
            IAeccDisplayStyle theStyle1, theStyle2, theStyle3;
            IAeccBandTitleStyle theStyle4;
            theStyle1 = theStyle2 = theStyle3 = null;
            theStyle4 = null;


            IAeccProfile _profileStart, _profileEnd;
            _profileStart = _profileEnd = null;

            // This call fills the style, title and profile references for the band. Only the third
            // display style is read afterwards, for its layer, so the call must leave that
            // reference non-null.
            acrxEntryPoint.getBandCommonStyle(profileView, nBandIndex, ref theStyle1, ref theStyle2, ref theStyle3, ref theStyle4, ref titletxt, ref _profileStart, ref _profileEnd);

            String mtext = String.Empty;
            // Every line and label in this band is put on this layer.
            string centerName = theStyle3.Layer;

            Point3d ptStart, ptEnd;
            // The left edge comes either from the profile view's X at station ss with elevation 0,
            // keeping the band origin's Y and Z, or from DrawObiFrame. DrawObiFrame draws through
            // wd and may move varOriginBand2 through its ref parameter.
            if (Is2009)
            {
                double resultX;
                double resultY;
                Object vari = null;
                profileView.FindXYAtStationAndElevation(ss, 0, out resultX, out resultY, out vari);
                varOriginBand2 = new Point3d(resultX, varOriginBand2.Y, varOriginBand2.Z);
            }
            else
            {
                acrxEntryPoint.DrawObiFrame(profileView, nBandIndex, ref varOriginBand2, wd, 7);
            }
            // This is the baseline from ss to se at mid-band height: X = station - ss + origin X,
            // so one drawing unit per station unit, and Y = origin Y + travno/2. ptStart and ptEnd
            // are later reused as the ends of the vertical ticks at BC and EC.
            ptStart = new Point3d(varOriginBand2.X, travno / 2 + varOriginBand2.Y, 0);
            ptEnd = new Point3d(se - ss + varOriginBand2.X, travno / 2 + varOriginBand2.Y, 0);

            // 256 is the AutoCAD ByLayer color index. It is kept unless getBandStyle returns
            // another color for the horizontalgeometry band.
            int color; color = 256;
            double t_height; t_height = acrxEntryPoint.bandtxtheight;
            string number2; number2 = acrxEntryPoint.dbstrForm;
            // The defaults passed in are the instance's current text height and number format. The
            // results are stored back on the instance, so every label below reads bandtxtheight
            // from there, and later calls through the same instance start from these values.
            acrxEntryPoint.getBandStyle(profileView, "horizontalgeometry", acrxEntryPoint.bandName, ref color,
                ref t_height, ref number2);
            acrxEntryPoint.bandtxtheight = t_height;
            acrxEntryPoint.dbstrForm = number2;
            IAeccAlignmentEntities entities = _alignment.Entities;
            // These hold the ids of an arc's neighbouring entities. Each arc case reuses them to
            // check whether a spiral touches the arc before drawing a tick.
            int lineEntityid = 0;
            int tempEntityid = 0;
            // This is the scale of the curvature offset: an arc of radius R is drawn
            // cw_flag*1000/R from the baseline. It starts at 10 and is only ever halved. One value
            // serves every curve in the band, so their offsets stay comparable with each other.
            double cw_flag = 10;
            int count = 0;
            //------------20100315 aif the linear lenth is too large,,,so set the lenth of stand for the value of 1000m，

            count = entities.Count;
            // The first pass halves cw_flag until every simple arc and every spiral-curve-spiral
            // arc fits the band. The test R < cw_flag*2000/(0.9*travno) is the same as
            // cw_flag*1000/R > 0.45*travno, so each offset ends no farther than 90% of the half
            // band height from the baseline.
            for (int i = 0; i < count; i++)
            {
                IAeccAlignmentEntity entity = entities.Item(i);

                AeccAlignmentEntityType eType = entity.Type;


                if (eType == AeccAlignmentEntityType.aeccArc)
                {
                    IAeccAlignmentArc varArc = (IAeccAlignmentArc)entity;
                    if (varArc != null)
                    {
                        double lineStarting = 0;
                        lineStarting = varArc.Radius;

                        // Example with travno 50: for cw_flag 10 the limit is 20000/45 = 444.4, so
                        // R = 300 fails. After one halving the limit is 222.2 and the loop stops,
                        // giving an offset of 5*1000/300 = 16.7, which is within 0.45*50 = 22.5.
                        // Only the absolute radius is tested, so the side of the turn does not
                        // matter.
                        if (Math.Abs(lineStarting) < 1.0 * cw_flag * 1000.0 * 2.0 / (travno * 9.0 / 10.0))
                        {
                            while (Math.Abs(lineStarting) < 1.0 * cw_flag * 1000 * 2.0 / (travno * 9.0 / 10.0)) { cw_flag = cw_flag / 2; }
                        }
                    }
                }
                else if (eType == AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup)
                {
                    // Only the group's arc radius is checked here. The group's spirals are drawn
                    // as ramps from zero up to that same arc offset, so they never rise beyond it.
                    IAeccAlignmentSCSGroup varSCurveArc = (IAeccAlignmentSCSGroup)entity;
                    IAeccAlignmentArc varArc = varSCurveArc.Arc;
                    if (varArc != null)
                    {
                        double lineStarting = 0;
                        lineStarting = varArc.Radius;

                        if (Math.Abs(lineStarting) < 1.0 * cw_flag * 1000 * 2.0 / (travno * 9.0 / 10.0))
                        {
                            while (Math.Abs(lineStarting) < 1.0 * cw_flag * 1000 * 2.0 / (travno * 9.0 / 10.0)) { cw_flag = cw_flag / 2; }
                        }
                    }
                }
            }

            // These hold the station range of the entity now being drawn and are overwritten for
            // each tangent, arc and spiral.
            double startingsta = 0.0;
            double endingsta = 0.0;

            // pts1 and pts2 are scratch endpoints shared by all entities across the loop, so their
            // Y can carry over from the previous entity. Each drawing branch below sets the Y it
            // draws with before drawing. tmpPt holds label positions.
            Point3d pts1 = new Point3d();
            Point3d pts2 = new Point3d();
            Point3d tmpPt = new Point3d();

            pts1 = new Point3d(varOriginBand2.X, travno / 2 + varOriginBand2.Y, pts1.Z);
            pts2 = new Point3d(varOriginBand2.X, travno / 2 + varOriginBand2.Y, pts2.Z);

            // This is the running IP number. It is raised for each arc and for each complete
            // spiral-curve-spiral group in collection order, whether or not that curve is in view,
            // so the numbers do not change as the view is panned.
            int IpIndex; IpIndex = 0;
            // The second pass draws each entity by its type. Tangents, arcs, spirals and
            // spiral-curve-spiral groups are handled; any other entity type is passed over.
            for (int i = 0; i < count; i++)
            {

                IAeccAlignmentEntity entity = entities.Item(i);

                AeccAlignmentEntityType eType = entity.Type;

                // A tangent has no curvature, so it is drawn on the baseline itself, with no
                // labels.
                if (eType == AeccAlignmentEntityType.aeccTangent)
                {
                    IAeccAlignmentTangent tan = (IAeccAlignmentTangent)entity;

                    if (tan != null)
                    {
                        startingsta = tan.StartingStation;
                        endingsta = tan.EndingStation;
                        bool realdraw = false;
                        //1.切线的起始点在视口范围内,
                        if ((startingsta >= ss) && (startingsta < se))
                        {
                            // Case 1: the tangent starts inside [ss, se). It is drawn from its
                            // start to its end, or to the right edge at se when it runs past the
                            // view; pts1.X + se - startingsta equals se - ss + origin X.
                            pts1 = new Point3d(startingsta - ss + varOriginBand2.X, pts1.Y, pts1.Z);
                            if ((endingsta >= ss) && (endingsta <= se))//切线的的终止点也在范围内，则切线从起点画到终点
                            {
                                pts2 = new Point3d(pts1.X + endingsta - startingsta, pts2.Y, pts2.Z);
                            }
                            else//切线的的终止点不在范围内，则切线从起点画到视口右边缘
                            {
                                pts2 = new Point3d(pts1.X + se - startingsta, pts2.Y, pts2.Z);
                            }
                            realdraw = true;
                        }
                        else if ((endingsta > ss) && (endingsta < se))//切线的终点在范围内，则切线从串口左近边缘开始到终点
                        {
                            // Case 2: only the end is inside the view, so the line starts at the
                            // left edge. Example with ss 100, se 400 and a tangent from 50 to 150:
                            // X runs from origin X to origin X + 50.
                            realdraw = true;
                            pts1 = new Point3d(varOriginBand2.X, pts1.Y, pts1.Z);
                            pts2 = new Point3d(pts1.X + endingsta - ss, pts2.Y, pts2.Z);
                        }
                        else if ((ss > startingsta) && (ss < endingsta))
                        {
                            // Case 3: the tangent starts before ss and ends after it without
                            // ending inside the view, so it covers the whole view from edge to
                            // edge. A tangent ending exactly at ss matches no case and is not
                            // drawn.
                            realdraw = true;
                            pts1 = new Point3d(varOriginBand2.X, pts1.Y, pts1.Z);
                            pts2 = new Point3d(pts1.X + se - ss, pts2.Y, pts2.Z);
                        }
                        else//直线完全在范围外
                        {
                            realdraw = false;
                        }
                        if (realdraw)//实际绘制
                        {
                            // Both ends are put back to baseline height, because the Y held in
                            // pts1 and pts2 may come from an earlier entity.
                            pts2 = new Point3d(pts2.X, travno / 2 + varOriginBand2.Y, pts2.Z);
                            pts1 = new Point3d(pts1.X, travno / 2 + varOriginBand2.Y, pts1.Z);

                            Line myline = new Line(pts1, pts2);
                            myline.Layer = centerName;
                            myline.ColorIndex = (int)(UInt16)color;
                            wd.Geometry.Draw(myline);
                            // The Line is only a temporary shape handed to WorldDraw. It is
                            // disposed right after drawing and is not added to the database here.
                            myline.Dispose();

                        }

                    }
                }
                else if (eType == AeccAlignmentEntityType.aeccArc)
                {
                    // A simple arc is drawn as a flat line at its curvature offset. BC and EC get
                    // vertical ticks and station labels when they lie in view, and an IP block is
                    // placed in the middle of the visible part.
                    IAeccAlignmentArc arc = (IAeccAlignmentArc)entity;

                    if (arc != null)
                    {
                        // The IP number is raised before the visibility test, so arcs out of view
                        // still use up a number.
                        IpIndex += 1;
                        double lineheigth; lineheigth = 0; lineheigth = arc.Radius; startingsta = arc.StartingStation; endingsta = arc.EndingStation;

                        // lineheigth becomes the signed radius: positive for a clockwise arc,
                        // negative otherwise. A positive value puts the curve line above the
                        // baseline and labels it (R); a negative one puts it below and labels it
                        // (L).
                        if (arc.Clockwise == false)
                        {
                            lineheigth = -1 * lineheigth;
                        }
                        bool realdraw = false;

                        // Case 1: the BC lies inside [ss, se). When the EC is inside too, a tick
                        // is first drawn at the EC between the curve level and the baseline.
                        if ((startingsta >= ss) && (startingsta < se))
                        {

                            pts1 = new Point3d(startingsta - ss + varOriginBand2.X, pts1.Y, pts1.Z);


                            if ((endingsta >= ss) && (endingsta <= se))
                            {
                                pts2 = new Point3d(pts1.X + endingsta - startingsta, pts2.Y, pts2.Z);
                                // The EC tick runs from the curve level travno/2 +
                                // cw_flag*1000/lineheigth to the baseline. Example: travno 50,
                                // cw_flag 5 and a counterclockwise arc of radius 300 give
                                // lineheigth -300, so the tick goes from 25 - 16.7 = 8.3 up to 25
                                // above the band origin.
                                ptStart = new Point3d(endingsta - ss + varOriginBand2.X, travno / 2 + cw_flag * 1000 / lineheigth + varOriginBand2.Y, ptStart.Z);
                                ptEnd = new Point3d(ptStart.X, travno / 2 + varOriginBand2.Y, ptEnd.Z);
                                lineEntityid = 0;
                                tempEntityid = 0;
                                // EntityBefore and EntityAfter are entity ids. The previous one is
                                // looked up only when positive, and the next one only when
                                // positive and not above the entity count. A missing neighbour
                                // keeps the default type aeccArc, which counts as not a spiral.
                                lineEntityid = arc.EntityBefore;
                                tempEntityid = arc.EntityAfter;
                                IAeccAlignmentEntity before = null;
                                IAeccAlignmentEntity after = null;
                                if (lineEntityid > 0)
                                    before = entities.EntityAtId(lineEntityid);
                                if ((tempEntityid <= count) && (tempEntityid > 0))
                                    after = entities.EntityAtId(tempEntityid);
                                AeccAlignmentEntityType beforetype = AeccAlignmentEntityType.aeccArc;
                                AeccAlignmentEntityType aftertype = AeccAlignmentEntityType.aeccArc;
                                if (before != null)
                                    beforetype = before.Type;
                                if (after != null)
                                    aftertype = after.Type;
                                // The tick is left out when a spiral touches the arc, because the
                                // spiral branch draws its own ramp between the baseline and the
                                // curve level at that point.
                                if ((beforetype != AeccAlignmentEntityType.aeccSpiral) && (aftertype != AeccAlignmentEntityType.aeccSpiral))
                                {
                                    Line myline = new Line(ptStart, ptEnd);
                                    myline.ColorIndex = (int)(UInt16)color;
                                    myline.Layer = centerName;
                                    wd.Geometry.Draw(myline);
                                    myline.Dispose();
                                }
                            }
                            else
                            {
                                // The arc runs past se, so the curve line stops at the right edge
                                // and no EC tick is drawn.
                                pts2 = new Point3d(pts1.X + se - startingsta, pts2.Y, pts2.Z);
                            }

                            // The arc starts in the view: its line and IP label are drawn by the
                            // shared block below.
                            realdraw = true;


                            // Neighbours are looked up again for the BC tick, with the same id
                            // rules as for the EC tick above.
                            lineEntityid = 0;
                            tempEntityid = 0;
                            lineEntityid = arc.EntityBefore;
                            tempEntityid = arc.EntityAfter;
                            IAeccAlignmentEntity before1 = null;
                            IAeccAlignmentEntity after1 = null;
                            if (lineEntityid > 0)
                                before1 = entities.EntityAtId(lineEntityid);
                            if ((tempEntityid <= count) && (tempEntityid > 0))
                                after1 = entities.EntityAtId(tempEntityid);

                            AeccAlignmentEntityType beforetype1 = AeccAlignmentEntityType.aeccArc;
                            AeccAlignmentEntityType aftertype1 = AeccAlignmentEntityType.aeccArc;
                            if (before1 != null)
                                beforetype1 = before1.Type;
                            if (after1 != null)
                                aftertype1 = after1.Type;
                            if ((beforetype1 != AeccAlignmentEntityType.aeccSpiral) && (aftertype1 != AeccAlignmentEntityType.aeccSpiral))
                            {
                                // The BC tick stands at pts1.X and runs from the curve level to
                                // the baseline.
                                ptStart = new Point3d(pts1.X, travno / 2 + cw_flag * 1000 / lineheigth + varOriginBand2.Y, ptStart.Z);
                                ptEnd = new Point3d(pts1.X, travno / 2 + varOriginBand2.Y, ptEnd.Z);
                                Line myline = new Line(ptStart, ptEnd);
                                myline.ColorIndex = (int)(UInt16)color;
                                myline.Layer = centerName;
                                wd.Geometry.Draw(myline);
                                myline.Dispose();
                            }
                            // This is the BC label at the arc's start. Its station goes back
                            // through getAheadSta with the station equations and is printed with
                            // three decimals, so a returned 1234.5 prints as 1234.500. Align
                            // follows the side of the curve.
                            CMText textline = new CMText();
                            textline.LayerName = centerName;
                            textline.Color = (UInt16)color;
                            if (lineheigth < 0)
                            {
                                textline.Align = 3;
                            }
                            else
                            {
                                textline.Align = 9;
                            }
                            mtext = string.Empty;
                            mtext = "BC={0}";
                            textline.TextString = string.Format(mtext, acrxEntryPoint.getAheadSta(startingsta, ref neweqs).ToString("F3"));
                            textline.TextHeight = acrxEntryPoint.bandtxtheight;
                            // The label sits 0.1 text heights from the baseline on the curve's
                            // side: above the baseline for a right-hand (positive) curve and below
                            // it for a left-hand one, so it lies between the baseline and the
                            // curve line.
                            if (lineheigth > 0)
                            {
                                tmpPt = new Point3d(pts1.X, travno / 2 + acrxEntryPoint.bandtxtheight * 0.1 + varOriginBand2.Y, pts1.Z);
                            }
                            else
                            {
                                tmpPt = new Point3d(pts1.X, travno / 2 - acrxEntryPoint.bandtxtheight * 0.1 + varOriginBand2.Y, pts1.Z);
                            }
                            textline.Location = tmpPt;
                            textline.Create(wd);


                            // The EC label shows the arc's ending station at pts2.X and is placed
                            // the same way as the BC label, with the mirrored Align.
                            CMText textline1 = new CMText();
                            textline1.LayerName = centerName;
                            textline1.Color = (UInt16)color;
                            if (lineheigth < 0)
                            {
                                textline1.Align = 1;
                            }
                            else
                            {
                                textline1.Align = 7;
                            }
                            mtext = "EC={0}";
                            textline1.TextString = string.Format(mtext, acrxEntryPoint.getAheadSta(endingsta, ref neweqs).ToString("F3"));
                            textline1.TextHeight = acrxEntryPoint.bandtxtheight;
                            if (lineheigth > 0)
                            {
                                tmpPt = new Point3d(pts2.X, travno / 2 + acrxEntryPoint.bandtxtheight * 0.1 + varOriginBand2.Y, pts2.Z);
                            }
                            else
                            {
                                tmpPt = new Point3d(pts2.X, travno / 2 - acrxEntryPoint.bandtxtheight * 0.1 + varOriginBand2.Y, pts2.Z);
                            }
                            textline1.Location = tmpPt;
                            textline1.Create(wd);
                        }
                        else if ((endingsta > ss) && (endingsta < se))
                        {
                            // Case 2: the arc begins before ss and ends inside the view. The curve
                            // line starts at the left edge, and only the EC end gets a tick and a
                            // station label.
                            realdraw = true;
                            pts1 = new Point3d(varOriginBand2.X, pts1.Y, pts1.Z);
                            pts2 = new Point3d(pts1.X + endingsta - ss, pts2.Y, pts2.Z);
                            // The EC tick spans the curve level and the baseline at the EC. Only
                            // the X of pts1 and pts2 matters here; their Y is set in the shared
                            // block below.
                            ptStart = new Point3d(endingsta - ss + varOriginBand2.X, travno / 2 + cw_flag * 1000 / lineheigth + varOriginBand2.Y, ptStart.Z);
                            ptEnd = new Point3d(ptStart.X, travno / 2 + varOriginBand2.Y, ptEnd.Z);

                            lineEntityid = 0;
                            tempEntityid = 0;
                            lineEntityid = arc.EntityBefore;
                            tempEntityid = arc.EntityAfter;
                            IAeccAlignmentEntity before2 = null;
                            IAeccAlignmentEntity after2 = null;
                            if (lineEntityid > 0)
                                before2 = entities.EntityAtId(lineEntityid);
                            if ((tempEntityid <= count) && (tempEntityid > 0))
                                after2 = entities.EntityAtId(tempEntityid);
                            AeccAlignmentEntityType beforetype2 = AeccAlignmentEntityType.aeccArc;
                            AeccAlignmentEntityType aftertype2 = AeccAlignmentEntityType.aeccArc;
                            if (before2 != null)
                                beforetype2 = before2.Type;
                            if (after2 != null)
                                aftertype2 = after2.Type;
                            if ((beforetype2 != AeccAlignmentEntityType.aeccSpiral) && (aftertype2 != AeccAlignmentEntityType.aeccSpiral))
                            {
                                Line myline = new Line(ptStart, ptEnd);
                                myline.ColorIndex = (int)(UInt16)color;
                                myline.Layer = centerName;
                                wd.Geometry.Draw(myline);
                                myline.Dispose();
                            }
                            CMText textline = new CMText();
                            textline.LayerName = centerName;
                            textline.Color = (UInt16)color;
                            if (lineheigth < 0)
                            {
                                textline.Align = 1;
                            }
                            else
                            {
                                textline.Align = 7;
                            }
                            mtext = string.Empty;
                            mtext = "EC={0}";
                            textline.TextString = string.Format(mtext, acrxEntryPoint.getAheadSta(endingsta, ref neweqs).ToString("F3"));
                            textline.TextHeight = acrxEntryPoint.bandtxtheight;
                            if (lineheigth > 0)
                            {
                                tmpPt = new Point3d(pts2.X, travno / 2 + acrxEntryPoint.bandtxtheight * 0.1 + varOriginBand2.Y, pts2.Z);
                            }
                            else
                            {
                                tmpPt = new Point3d(pts2.X, travno / 2 - acrxEntryPoint.bandtxtheight * 0.1 + varOriginBand2.Y, pts2.Z);
                            }
                            textline.Location = tmpPt;
                            textline.Create(wd);
                        }
                        else if ((ss > startingsta) && (ss < endingsta))
                        {
                            // Case 3: the arc spans the whole view. Only the curve line and the IP
                            // block are drawn, with no ticks or station labels.
                            realdraw = true;
                            pts1 = new Point3d(varOriginBand2.X, pts1.Y, pts1.Z);
                            pts2 = new Point3d(pts1.X + se - ss, pts2.Y, pts2.Z);
                        }
                        else
                        {
                            realdraw = false;
                        }
                        // This shared block draws the arc's curve line and IP block for all three
                        // visible cases.
                        if (realdraw)
                        {
                            ptStart = new Point3d(ptStart.X, travno / 2 + varOriginBand2.Y, ptStart.Z);
                            ptEnd = new Point3d(ptEnd.X, travno / 2 + varOriginBand2.Y, ptEnd.Z);
                            // Both ends are first reset to the baseline and then moved to the
                            // curve level cw_flag*1000/lineheigth. pts2 copies pts1's Y so that
                            // the curve line is level.
                            pts1 = new Point3d(pts1.X, travno / 2 + varOriginBand2.Y, pts1.Z);
                            pts2 = new Point3d(pts2.X, travno / 2 + varOriginBand2.Y, pts2.Z);

                            pts1 = new Point3d(pts1.X, pts1.Y + cw_flag * 1000 / lineheigth, pts1.Z);
                            pts2 = new Point3d(pts2.X, pts1.Y, pts2.Z);
                            Line myline = new Line(pts1, pts2);
                            myline.Layer = centerName;
                            myline.ColorIndex = (int)(UInt16)color;
                            wd.Geometry.Draw(myline);
                            myline.Dispose();

                            // The IP block for the arc has three lines. The first holds the number
                            // and side. The second holds IA from DeflectedAngle and R as the
                            // absolute radius. The third holds TL from ExternalTangent, CL from
                            // Length and SL from ExternalSecant. Every value has three decimals.
                            CMText textline = new CMText();
                            textline.LayerName = centerName;
                            textline.Color = (UInt16)color;
                            String feng;
                            if (lineheigth < 0)
                            {
                                feng = "(L)";
                                textline.Align = 8;
                            }
                            else
                            {
                                feng = "(R)";
                                textline.Align = 2;
                            }
                            double seg4 = 0;
                            seg4 = arc.DeflectedAngle;
                            double seg1 = 0;
                            seg1 = arc.ExternalTangent;
                            double leng = 0;
                            leng = arc.Length;
                            double ewaide = 0;
                            ewaide = arc.ExternalSecant;

                            mtext = string.Empty;
                            number2.Substring(2);
                            mtext = "IP.{0} {1}\nIA={2} R={3}\nTL={4} CL={5} SL={6}";
                            string strIpIndex = IpIndex.ToString();
                            string flagfortow = string.Format(mtext,
                                strIpIndex,
                                feng,
                                seg4.ToString("F3"),
                                Math.Abs(lineheigth).ToString("F3"),
                                seg1.ToString("F3"),
                                leng.ToString("F3"),
                                ewaide.ToString("F3")

                                );

                            textline.TextString = flagfortow;
                            textline.TextHeight = acrxEntryPoint.bandtxtheight;
                            // The IP block is centred on the visible part of the curve line. It is
                            // kept 0.1 text heights off that line toward the baseline: above a
                            // left-hand curve line, below a right-hand one. Example: pts1.X 40 and
                            // pts2.X 160 put it at X 100.
                            tmpPt = new Point3d((pts1.X + pts2.X) / 2, travno / 2 + cw_flag * 1000 / lineheigth + acrxEntryPoint.bandtxtheight * 0.1 + varOriginBand2.Y, tmpPt.Z);
                            if (lineheigth > 0)
                            {
                                tmpPt = new Point3d(tmpPt.X, travno / 2 + cw_flag * 1000 / lineheigth - acrxEntryPoint.bandtxtheight * 0.1 + varOriginBand2.Y, tmpPt.Z);
                            }
                            textline.Location = tmpPt;
                            textline.Create(wd);

                        }
                    }
                }
                else if (eType == AeccAlignmentEntityType.aeccSpiral)
                {
                    // A standalone spiral is drawn as a straight ramp between the baseline and the
                    // curve level of its curved end. It gets a KA or KE label at its tangent end
                    // and A and L labels along the ramp.
                    IAeccAlignmentSpiral spiral = (IAeccAlignmentSpiral)entity;
                    if (spiral != null)
                    {

                        AeccAlignmentSpiralDirectionType spiraldirec;

                        double spiralA = 0;
                        double spiralleng = 0;
                        double spiralRIn = 0;
                        double spiralROut = 0;
                        double spiralH = 0;
                        int spiralIfOut = 0;
                        spiralleng = spiral.Length;
                        spiralA = spiral.A;
                        spiralRIn = spiral.RadiusIn;

                        // An infinite radius is
                        // set to 0, which marks that end as the tangent end. spiralIfOut records
                        // which end that is: 0 means the spiral runs into the curve at its end,
                        // and 1 means it leaves the curve from its start.
                        if (double.IsInfinity(spiralRIn))
                        {
                            spiralRIn = 0;
                            spiralIfOut = 0;
                        }
                        // When neither radius is infinite, spiralIfOut stays 0, and the spiral is
                        // drawn as if it runs into a curve of radius RadiusOut.
                        spiralROut = spiral.RadiusOut;
                        if (double.IsInfinity(spiralROut))
                        {
                            spiralROut = 0;
                            spiralIfOut = 1;
                        }

                        spiraldirec = spiral.Direction;
                        startingsta = spiral.StartingStation;
                        endingsta = spiral.EndingStation;
                        // spiralH is the signed radius at the curved end: RadiusOut for a spiral
                        // running into a curve and RadiusIn for one leaving it. It is negated for
                        // a left-hand spiral, so it follows the same sign rule as an arc.
                        if (spiralIfOut == 0)
                        {
                            if (spiraldirec == AeccAlignmentSpiralDirectionType.aeccAlignmentSpiralDirectionLeft)
                            {
                                spiralH = -1 * spiralROut;
                            }
                            else
                            {
                                spiralH = spiralROut;
                            }
                        }
                        else
                        {
                            if (spiraldirec == AeccAlignmentSpiralDirectionType.aeccAlignmentSpiralDirectionLeft)
                            {
                                spiralH = -1 * spiralRIn;
                            }
                            else
                            {
                                spiralH = spiralRIn;
                            }
                        }

                        bool realdraw = false;
                        // Case 1: the spiral starts in [ss, se). When it lies fully inside, the
                        // ramp goes from the baseline at the start to the full offset at the end
                        // for an entering spiral, and the other way round for a leaving one.
                        if ((startingsta >= ss) && (startingsta < se))
                        {

                            pts1 = new Point3d(startingsta - ss + varOriginBand2.X, pts1.Y, pts1.Z);

                            if ((endingsta >= ss) && (endingsta <= se))
                            {
                                pts2 = new Point3d(pts1.X + endingsta - startingsta, pts2.Y, pts2.Z);
                                if (spiralIfOut == 0)
                                {
                                    pts1 = new Point3d(pts1.X, travno / 2 + varOriginBand2.Y, pts1.Z);
                                    pts2 = new Point3d(pts2.X, travno / 2 + cw_flag * 1000 / spiralH + varOriginBand2.Y, pts2.Z);
                                }
                                else
                                {
                                    pts2 = new Point3d(pts2.X, travno / 2 + varOriginBand2.Y, pts2.Z);
                                    pts1 = new Point3d(pts1.X, travno / 2 + cw_flag * 1000 / spiralH + varOriginBand2.Y, pts1.Z);
                                }

                            }
                            else
                            {
                                // The spiral runs past se, so the ramp is cut at the right edge,
                                // and its height there is interpolated linearly over the spiral's
                                // station range.
                                pts2 = new Point3d(pts1.X + se - startingsta, pts2.Y, pts2.Z);
                                if (spiralIfOut == 0)
                                {
                                    pts1 = new Point3d(pts1.X, travno / 2 + varOriginBand2.Y, pts1.Z);
                                    // When the spiral is clipped at se, its offset is scaled by
                                    // the fraction of the spiral inside the view. For example, a
                                    // spiral from 100 to 200 cut at se = 150 keeps half the ramp.
                                    pts2 = new Point3d(pts2.X, travno / 2 + cw_flag * 1000 / spiralH * (se - startingsta) / (endingsta - startingsta) + varOriginBand2.Y, pts2.Z);
                                }
                                else
                                {
                                    // For a leaving spiral cut at se, the right-edge height is the
                                    // share of the drop still to go. Example: spiral 100 to 200,
                                    // se 150 and full offset 20 give 20*(200-150)/100 = 10.
                                    pts2 = new Point3d(pts2.X, travno / 2 + cw_flag * 1000 / spiralH * (endingsta - se) / (endingsta - startingsta) + varOriginBand2.Y, pts2.Z);
                                    pts1 = new Point3d(pts1.X, travno / 2 + cw_flag * 1000 / spiralH + varOriginBand2.Y, pts1.Z);
                                }
                            }
                            realdraw = true;

                        }
                        else if ((endingsta > ss) && (endingsta < se))//起点在范围外
                        {
                            // Case 2: the spiral starts before ss and ends in the view. The ramp
                            // begins at the left edge with the height interpolated at ss.
                            realdraw = true;
                            pts1 = new Point3d(varOriginBand2.X, pts1.Y, pts1.Z);
                            pts2 = new Point3d(pts1.X + endingsta - ss, pts2.Y, pts2.Z);
                            if (spiralIfOut == 0)
                            {
                                // When the spiral is clipped at ss, the offset at the left edge is
                                // scaled by how far ss lies into the spiral.
                                pts1 = new Point3d(pts1.X, travno / 2 + cw_flag * 1000 / spiralH * (ss - startingsta) / (endingsta - startingsta) + varOriginBand2.Y, pts1.Z);
                                // The end inside the view takes the full offset. Example: a spiral
                                // from 100 to 200 running into a right-hand curve of radius 500,
                                // with cw_flag 10 and ss 150, starts 10*1000/500*(150-100)/100 =
                                // 10 above the baseline at the left edge and rises to 20 at
                                // station 200.
                                pts2 = new Point3d(pts2.X, travno / 2 + cw_flag * 1000 / spiralH + varOriginBand2.Y, pts2.Z);
                            }
                            else
                            {
                                pts2 = new Point3d(pts2.X, travno / 2 + varOriginBand2.Y, pts2.Z);
                                // A leaving spiral cut at ss starts at the height it still has
                                // there, (endingsta - ss)/(endingsta - startingsta) of the full
                                // offset, and ends on the baseline.
                                pts1 = new Point3d(pts1.X, travno / 2 + cw_flag * 1000 / spiralH * (endingsta - ss) / (endingsta - startingsta) + varOriginBand2.Y, pts1.Z);
                            }
                        }
                        else if ((ss > startingsta) && (ss < endingsta))
                        {
                            // Case 3: the view lies inside the spiral, so both ends are
                            // interpolated, one at ss and one at se.
                            realdraw = true;
                            pts1 = new Point3d(varOriginBand2.X, pts1.Y, pts1.Z);
                            pts2 = new Point3d(pts1.X + se - ss, pts2.Y, pts2.Z);
                            if (spiralIfOut == 0)
                            {
                                pts1 = new Point3d(pts1.X, travno / 2 + cw_flag * 1000 / spiralH * (ss - startingsta) / (endingsta - startingsta) + varOriginBand2.Y, pts1.Z);
                                pts2 = new Point3d(pts2.X, travno / 2 + cw_flag * 1000 / spiralH * (se - startingsta) / (endingsta - startingsta) + varOriginBand2.Y, pts2.Z);
                            }
                            else
                            {
                                pts2 = new Point3d(pts2.X, travno / 2 + cw_flag * 1000 / spiralH * (endingsta - se) / (endingsta - startingsta) + varOriginBand2.Y, pts2.Z);
                                pts1 = new Point3d(pts1.X, travno / 2 + cw_flag * 1000 / spiralH * (endingsta - ss) / (endingsta - startingsta) + varOriginBand2.Y, pts1.Z);
                            }
                        }
                        else
                        {
                            realdraw = false;
                        }
                        // Only the spiral's tangent end gets a station label, and only when that
                        // end lies strictly inside (ss, se). A spiral starting exactly at ss is
                        // drawn but gets no KA label.
                        if (realdraw)
                        {
                            if (spiralIfOut == 0)
                            {
                                if (startingsta > ss && startingsta < se)
                                {
                                    // The KA label stands at the ramp's start, 0.1 text heights
                                    // from the baseline toward the curve's side, with its station
                                    // passed back through getAheadSta.
                                    CMText textline = new CMText();

                                    textline.LayerName = centerName;
                                    textline.Color = (UInt16)color;
                                    if (spiralH < 0)
                                    {
                                        textline.Align = 3;
                                    }
                                    else
                                    {
                                        textline.Align = 9;
                                    }

                                    mtext = string.Empty;
                                    mtext = "KA={0}";
                                    textline.TextString = string.Format(mtext, acrxEntryPoint.getAheadSta(startingsta, ref neweqs).ToString("F3"));


                                    textline.TextHeight = acrxEntryPoint.bandtxtheight;
                                    if (spiralH > 0)
                                    {
                                        tmpPt = new Point3d(pts1.X, travno / 2 + acrxEntryPoint.bandtxtheight * 0.1 + varOriginBand2.Y, tmpPt.Z);
                                    }
                                    else
                                    {
                                        tmpPt = new Point3d(pts1.X, travno / 2 - acrxEntryPoint.bandtxtheight * 0.1 + varOriginBand2.Y, tmpPt.Z);
                                    }
                                    textline.Location = tmpPt;
                                    textline.Create(wd);
                                }

                            }
                            else
                            {


                                if (endingsta > ss && endingsta < se)
                                {
                                    // The KE label stands at the ramp's end and is placed the same
                                    // way, with the mirrored Align.
                                    CMText textline = new CMText();

                                    textline.LayerName = centerName;
                                    textline.Color = (UInt16)color;
                                    if (spiralH < 0)
                                    {
                                        textline.Align = 1;
                                    }
                                    else
                                    {
                                        textline.Align = 7;
                                    }
                                    mtext = string.Empty;
                                    mtext = "KE={0}";
                                    textline.TextString = string.Format(mtext, acrxEntryPoint.getAheadSta(endingsta, ref neweqs).ToString("F3"));


                                    textline.TextHeight = acrxEntryPoint.bandtxtheight;
                                    if (spiralH > 0)
                                    {
                                        tmpPt = new Point3d(pts2.X, travno / 2 + acrxEntryPoint.bandtxtheight * 0.1 + varOriginBand2.Y, tmpPt.Z);
                                    }
                                    else
                                    {
                                        tmpPt = new Point3d(pts2.X, travno / 2 - acrxEntryPoint.bandtxtheight * 0.1 + varOriginBand2.Y, tmpPt.Z);
                                    }
                                    textline.Location = tmpPt;
                                    textline.Create(wd);
                                }
                            }

                            pts1 = new Point3d(pts1.X, pts1.Y, pts1.Z);
                            pts2 = new Point3d(pts2.X, pts2.Y, pts2.Z);
                            Line myline = new Line(pts1, pts2);
                            myline.ColorIndex = (int)(UInt16)color;
                            myline.Layer = centerName;
                            wd.Geometry.Draw(myline);
                            myline.Dispose();

                            // The A label shows the absolute spiral parameter. It is rotated to
                            // the ramp's slope in degrees, 180/π times the arctangent of rise over
                            // run, and anchored near the ramp's midpoint.
                            CMText textline1 = new CMText();
                            textline1.LayerName = centerName;
                            textline1.Color = (UInt16)color;

                            textline1.Align = 8;
                            mtext = string.Empty;
                            mtext = "A={0}";
                            string flagfortow = string.Format(mtext, Math.Abs(spiralA).ToString("F3"));
                            textline1.TextString = flagfortow;
                            textline1.Angle = 180 * Math.Atan((pts2.Y - pts1.Y) / (pts2.X - pts1.X)) / Math.PI;
                            textline1.TextHeight = acrxEntryPoint.bandtxtheight;

                            tmpPt = new Point3d((pts1.X + pts2.X) / 2, (pts2.Y + pts1.Y) / 2, tmpPt.Z);
                            // Kk1 is the ramp slope, and (-k, 1)/sqrt(1+k²) is the unit normal on
                            // its upper side, so the A label is moved 0.1 text heights off the
                            // ramp above it. For a level ramp (k = 0) that move is straight up.
                            double Kk1 = (pts2.Y - pts1.Y) / (pts2.X - pts1.X);
                            Point3d wenzi2 = new Point3d(tmpPt.X - acrxEntryPoint.bandtxtheight * 0.1 * Kk1 / Math.Sqrt(1 + Kk1 * Kk1), tmpPt.Y + acrxEntryPoint.bandtxtheight * 0.1 / Math.Sqrt(1 + Kk1 * Kk1), tmpPt.Z);
                            textline1.Location = wenzi2;
                            textline1.Create(wd);


                            // The L label shows the spiral length. It uses the same rotation and
                            // is moved the same distance to the other side of the ramp.
                            CMText textline2 = new CMText();
                            textline2.LayerName = centerName;
                            textline2.Color = (UInt16)color;
                            textline2.Angle = 180 * Math.Atan((pts2.Y - pts1.Y) / (pts2.X - pts1.X)) / Math.PI;
                            textline2.Align = 2;
                            mtext = "L={0}";
                            flagfortow = string.Format(mtext, spiralleng.ToString("F3"));
                            textline2.TextString = flagfortow;
                            textline2.TextHeight = acrxEntryPoint.bandtxtheight;

                            wenzi2 = new Point3d(tmpPt.X + acrxEntryPoint.bandtxtheight * 0.1 * Kk1 / Math.Sqrt(1 + Kk1 * Kk1), tmpPt.Y - acrxEntryPoint.bandtxtheight * 0.1 / Math.Sqrt(1 + Kk1 * Kk1), tmpPt.Z);
                            textline2.Location = wenzi2;
                            textline2.Create(wd);
                        }
                    }

                }
                else if (eType == AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup)
                {
                    // A spiral-curve-spiral group is drawn as three pieces in station order: the
                    // incoming ramp, the flat arc line and the outgoing ramp. Each piece is
                    // clipped to the view on its own.
                    IAeccAlignmentSCSGroup varSCurve = (IAeccAlignmentSCSGroup)entity;

                    if (varSCurve != null)
                    {
                        IAeccAlignmentSpiral varSpiralIn = varSCurve.SpiralIn;

                        IAeccAlignmentArc varArc = varSCurve.Arc;
                        IAeccAlignmentSpiral varSpiralOut = varSCurve.SpiralOut;
                        // The group is drawn only when all three parts are present, and it then
                        // takes the next IP number.
                        if ((varSpiralIn != null) && (varSpiralOut != null) && (varArc != null))
                        {
                            IpIndex += 1;
                            double lineRArc = 0;
                            lineRArc = varArc.Radius;
                            bool realdrawsline = true;
                            bool realdrawarc = true;
                            bool realdrawsline2 = true;
                            double endingsta1 = 0; double startingsta1 = 0; double randius1;
                            // randius1 becomes the BC, the end of the incoming spiral, and
                            // endingsta1 the EC, the start of the outgoing spiral. With a
                            // zero-length spiral they keep the group's start or end, so that ramp
                            // becomes a vertical step.
                            randius1 = varSCurve.StartingStation; endingsta1 = varSCurve.EndingStation;
                            double lid1 = 0.0;
                            double lid2 = 0.0;
                            lid1 = varSpiralIn.Length;
                            lid2 = varSpiralOut.Length;
                            if (lid1 > 0)
                            {
                                randius1 = varSpiralIn.EndingStation;
                                // The curve side is taken from the incoming spiral's direction,
                                // and only when that spiral has length. Otherwise lineRArc keeps
                                // the radius as the arc returns it.
                                if (varSpiralIn.Direction == AeccAlignmentSpiralDirectionType.aeccAlignmentSpiralDirectionLeft) { lineRArc *= -1; }
                            }
                            if (lid2 > 0)
                            {
                                endingsta1 = varSpiralOut.StartingStation;
                            }

                            double startingsta2 = 0; double endingsta2 = 0;
                            // startingsta2 and endingsta2 are the group's own start and end, where
                            // its ramps meet the baseline.
                            startingsta2 = varSCurve.StartingStation; endingsta2 = varSCurve.EndingStation;

                            //切线段一  注意：（这一段只在IP点之前画）
                            if ((startingsta2 >= ss) && (startingsta2 < se))
                            {
                                // Case 1 for the incoming ramp: the group starts in [ss, se), so
                                // the ramp starts on the baseline at the group's start.
                                pts1 = new Point3d(startingsta2 - ss + varOriginBand2.X, travno / 2 + varOriginBand2.Y, 0);

                                if ((randius1 >= ss) && (randius1 < se))
                                {
                                    // The BC is in view, so the ramp ends there at the full offset
                                    // 1000*cw_flag/lineRArc.
                                    pts2 = new Point3d(randius1 - ss + varOriginBand2.X, travno / 2 + 1000 * cw_flag / lineRArc + varOriginBand2.Y, pts2.Z);
                                }
                                else
                                {
                                    pts2 = new Point3d(se - ss + varOriginBand2.X, pts2.Y, pts2.Z);
                                    if ((randius1 - startingsta2) == 0)
                                    {
                                        pts2 = new Point3d(pts2.X, travno / 2 + 1000 * cw_flag / lineRArc + varOriginBand2.Y, pts2.Z);
                                    }
                                    else
                                    {
                                        // The BC lies beyond se, so the ramp is cut at the right
                                        // edge at (se - start)/(BC - start) of the full offset.
                                        pts2 = new Point3d(pts2.X, travno / 2 + (se - startingsta2) * (1000 * cw_flag / lineRArc) / (randius1 - startingsta2) + varOriginBand2.Y, pts2.Z);
                                    }
                                }
                            }
                            else if ((randius1 > ss) && (randius1 < se))
                            {
                                // Case 2: the BC lies inside (ss, se) and the group starts before
                                // ss. The left-edge height is interpolated at ss. Example: start
                                // 100, BC 200, ss 150 and full offset 20 give 10.
                                if ((randius1 - startingsta2) == 0)
                                {
                                    pts1 = new Point3d(pts1.X, travno / 2 + 1000 * cw_flag / lineRArc + varOriginBand2.Y, pts1.Z);
                                }
                                else
                                {
                                    pts1 = new Point3d(pts1.X, travno / 2 + (ss - startingsta2) * (1000 * cw_flag / lineRArc) / (randius1 - startingsta2) + varOriginBand2.Y, pts1.Z);
                                }

                                // X is set after the heights; pts2 lies at the BC on the curve
                                // level.
                                pts1 = new Point3d(varOriginBand2.X, pts1.Y, pts1.Z);
                                pts2 = new Point3d(randius1 - ss + varOriginBand2.X, travno / 2 + 1000 * cw_flag / lineRArc + varOriginBand2.Y, 0);
                            }
                            else if ((ss > startingsta2) && (ss < randius1))
                            {
                                // Case 3: the view lies inside the incoming ramp, so both the left
                                // and right edge heights are interpolated.
                                if ((randius1 - startingsta2) == 0)
                                {
                                    pts1 = new Point3d(pts1.X, travno / 2 + 1000 * cw_flag / lineRArc + varOriginBand2.Y, pts1.Z);
                                    pts2 = new Point3d(pts2.X, travno / 2 + 1000 * cw_flag / lineRArc + varOriginBand2.Y, pts2.Z);
                                }
                                else
                                {
                                    pts1 = new Point3d(pts1.X, travno / 2 + (ss - startingsta2) * (1000 * cw_flag / lineRArc) / (randius1 - startingsta2) + varOriginBand2.Y, pts1.Z);
                                    pts2 = new Point3d(pts2.X, travno / 2 + (se - startingsta2) * (1000 * cw_flag / lineRArc) / (randius1 - startingsta2) + varOriginBand2.Y, pts2.Z);
                                }

                                pts1 = new Point3d(varOriginBand2.X, pts1.Y, 0);
                                pts2 = new Point3d(se - ss + varOriginBand2.X, pts2.Y, 0);
                            }
                            else
                            {
                                realdrawsline = false;
                            }

                            if (realdrawsline)
                            {
                                Line myline = new Line(pts1, pts2);
                                myline.Layer = centerName;
                                myline.ColorIndex = (int)(UInt16)color;
                                wd.Geometry.Draw(myline);
                                myline.Dispose();

                                //画文字
                                double spilen1 = 0;
                                spilen1 = varSpiralIn.Length;


                                // With a real incoming spiral, A and L are written along the ramp
                                // with the same normal offset as a standalone spiral. KA is added
                                // at the group start and BC at the BC, each only when that station
                                // lies in [ss, se).
                                if (spilen1 > 0)
                                {
                                    CMText textline1 = new CMText();
                                    textline1.Color = (UInt16)color;
                                    textline1.LayerName = centerName;
                                    textline1.Angle = 180 * Math.Atan((pts2.Y - pts1.Y) / (pts2.X - pts1.X)) / Math.PI;

                                    textline1.Align = 8;
                                    double seg3 = 0;
                                    seg3 = varSpiralIn.A;

                                    mtext = string.Empty;
                                    mtext = "A={0}";
                                    string flagfortow = string.Format(mtext, seg3.ToString("F3"));
                                    textline1.TextString = flagfortow;
                                    textline1.TextHeight = acrxEntryPoint.bandtxtheight;
                                    tmpPt = new Point3d((pts1.X + pts2.X) / 2, (pts2.Y + pts1.Y) / 2, tmpPt.Z);

                                    double Kk2 = (pts2.Y - pts1.Y) / (pts2.X - pts1.X);
                                    Point3d wenzi2 = new Point3d(tmpPt.X - acrxEntryPoint.bandtxtheight * 0.1 * Kk2 / Math.Sqrt(1 + Kk2 * Kk2), tmpPt.Y + acrxEntryPoint.bandtxtheight * 0.1 / Math.Sqrt(1 + Kk2 * Kk2), tmpPt.Z);
                                    textline1.Location = wenzi2;
                                    textline1.Create(wd);

                                    CMText textline2 = new CMText();
                                    textline2.Color = (UInt16)color;
                                    textline2.LayerName = centerName;
                                    textline2.Align = 2;
                                    textline2.Angle = 180 * Math.Atan((pts2.Y - pts1.Y) / (pts2.X - pts1.X)) / Math.PI;

                                    mtext = "L={0}";
                                    flagfortow = string.Format(mtext, spilen1.ToString("F3"));
                                    textline2.TextString = flagfortow;

                                    textline2.TextHeight = acrxEntryPoint.bandtxtheight;

                                    wenzi2 = new Point3d(tmpPt.X + acrxEntryPoint.bandtxtheight * 0.1 * Kk2 / Math.Sqrt(1 + Kk2 * Kk2), tmpPt.Y - acrxEntryPoint.bandtxtheight * 0.1 / Math.Sqrt(1 + Kk2 * Kk2), tmpPt.Z);
                                    textline2.Location = wenzi2;
                                    textline2.Create(wd);

                                    //点里程

                                    if ((startingsta2 >= ss) && (startingsta2 < se))
                                    {
                                        CMText textline3 = new CMText();
                                        textline3.Color = (UInt16)color;
                                        textline3.LayerName = centerName;
                                        mtext = "KA={0}";
                                        string flagfortext = string.Format(mtext, acrxEntryPoint.getAheadSta(startingsta2, ref neweqs).ToString("F3"));
                                        textline3.TextString = flagfortext;
                                        textline3.TextHeight = acrxEntryPoint.bandtxtheight;
                                        // KA goes on the baseline, on the side away from the curve
                                        // line: above it for a left-hand curve and below it for a
                                        // right-hand one.
                                        if (lineRArc < 0)
                                        {
                                            textline3.Align = 8;
                                            wenzi2 = new Point3d(pts1.X, travno / 2 + acrxEntryPoint.bandtxtheight * 0.1 + varOriginBand2.Y, wenzi2.Z);
                                        }
                                        else
                                        {
                                            textline3.Align = 2;
                                            wenzi2 = new Point3d(pts1.X, travno / 2 - acrxEntryPoint.bandtxtheight * 0.1 + varOriginBand2.Y, wenzi2.Z);
                                        }
                                        textline3.Location = wenzi2;

                                        textline3.Create(wd);

                                    }

                                    if ((randius1 >= ss) && (randius1 < se))
                                    {
                                        CMText textline = new CMText();
                                        textline.Color = (UInt16)color;
                                        textline.LayerName = centerName;
                                        mtext = "BC={0}";
                                        string flagfortext = string.Format(mtext, acrxEntryPoint.getAheadSta(randius1, ref neweqs).ToString("F3"));
                                        textline.TextString = flagfortext;
                                        textline.TextHeight = acrxEntryPoint.bandtxtheight;
                                        // BC sits 0.1 text heights beyond the curve level, on the
                                        // side away from the baseline.
                                        if (lineRArc < 0)
                                        {
                                            textline.Align = 2;
                                            wenzi2 = new Point3d(pts2.X, pts2.Y - acrxEntryPoint.bandtxtheight * 0.1, wenzi2.Z);
                                        }
                                        else
                                        {
                                            textline.Align = 8;
                                            wenzi2 = new Point3d(pts2.X, pts2.Y + acrxEntryPoint.bandtxtheight * 0.1, wenzi2.Z);
                                        }
                                        textline.Location = wenzi2;
                                        textline.Create(wd);
                                    }
                                }
                                else
                                {
                                    // With a zero-length incoming spiral, the ramp is the vertical
                                    // step at the group start. A single BC label with the group's
                                    // starting station is placed beyond the curve level at that
                                    // step.
                                    CMText textline = new CMText();
                                    textline.Color = (UInt16)color;
                                    textline.LayerName = centerName;
                                    if (lineRArc < 0)
                                    {
                                        tmpPt = new Point3d(pts1.X, pts2.Y - acrxEntryPoint.bandtxtheight * 0.1, tmpPt.Z);
                                        textline.Align = 3;
                                    }
                                    else
                                    {
                                        tmpPt = new Point3d(pts1.X, pts2.Y + acrxEntryPoint.bandtxtheight * 0.1, tmpPt.Z);
                                        textline.Align = 9;
                                    }
                                    mtext = "BC={0}";
                                    string flagfortext = string.Format(mtext, acrxEntryPoint.getAheadSta(startingsta2, ref neweqs).ToString("F3"));

                                    textline.TextString = flagfortext;
                                    textline.TextHeight = acrxEntryPoint.bandtxtheight;
                                    textline.Location = tmpPt;
                                    textline.Create(wd);
                                }

                            }

                            // The flat curve line runs from BC to EC at the full offset. It is
                            // clipped like a simple arc: BC in view, EC in view, or the view
                            // inside the curve.
                            if ((randius1 >= ss) && (randius1 < se))
                            {
                                pts1 = new Point3d(randius1 - ss + varOriginBand2.X, travno / 2 + 1000 * cw_flag / lineRArc + varOriginBand2.Y, 0);
                                if ((endingsta1 >= ss) && (endingsta1 < se))
                                {
                                    pts2 = new Point3d(endingsta1 - ss + varOriginBand2.X, travno / 2 + 1000 * cw_flag / lineRArc + varOriginBand2.Y, pts2.Z);
                                }
                                else
                                {
                                    pts2 = new Point3d(se - ss + varOriginBand2.X, travno / 2 + 1000 * cw_flag / lineRArc + varOriginBand2.Y, pts2.Z);
                                }

                            }
                            else if ((endingsta1 > ss) && (endingsta1 < se))
                            {
                                pts1 = new Point3d(varOriginBand2.X, travno / 2 + 1000 * cw_flag / lineRArc + varOriginBand2.Y, 0);
                                pts2 = new Point3d(endingsta1 - ss + varOriginBand2.X, travno / 2 + 1000 * cw_flag / lineRArc + varOriginBand2.Y, pts2.Z);
                            }
                            else if ((ss > randius1) && (ss < endingsta1))
                            {
                                pts1 = new Point3d(varOriginBand2.X, travno / 2 + 1000 * cw_flag / lineRArc + varOriginBand2.Y, 0);
                                pts2 = new Point3d(se - ss + varOriginBand2.X, travno / 2 + 1000 * cw_flag / lineRArc + varOriginBand2.Y, 0);
                            }
                            else
                            {
                                realdrawarc = false;
                            }
                            if (realdrawarc)
                            {
                                Line myline = new Line(pts1, pts2);
                                myline.Layer = centerName;
                                myline.ColorIndex = color;
                                wd.Geometry.Draw(myline);
                                myline.Dispose();

                                // The group's IP block uses the same layout and values as a simple
                                // arc's, taken from the group's arc. The side comes from the sign
                                // of lineRArc.
                                CMText textline = new CMText();
                                textline.Color = (UInt16)color;
                                textline.LayerName = centerName;
                                String feng1;
                                if (lineRArc < 0)
                                {
                                    feng1 = "(L)";
                                    textline.Align = 8;
                                }
                                else
                                {
                                    feng1 = "(R)";
                                    textline.Align = 2;
                                }
                                double lineRArc11 = 0;
                                lineRArc11 = varArc.ExternalTangent;
                                double lineRArc22 = 0;
                                lineRArc22 = varArc.Length;
                                double waide = 0;
                                waide = varArc.ExternalSecant;
                                double zongj = 0;
                                zongj = varArc.DeflectedAngle;
                                mtext = string.Empty;
                                number2.Substring(2);
                                mtext = "IP.{0} {1}\nIA={2} R={3}\nTL={4} CL={5} SL={6}";
                                // "D" formatting gives the same digits as the plain ToString used
                                // for simple arcs.
                                string strIpIndex = IpIndex.ToString("D");
                                string flagfortext = string.Format(mtext,
                                    strIpIndex,
                                    feng1,
                                    zongj.ToString("F3"),
                                    Math.Abs(lineRArc).ToString("F3"),
                                    lineRArc11.ToString("F3"),
                                    lineRArc22.ToString("F3"),
                                    waide.ToString("F3"));
                                textline.TextString = flagfortext;
                                textline.TextHeight = acrxEntryPoint.bandtxtheight;
                                //计算单独计算偏移值
                                if (lineRArc <= 0)
                                {
                                    // The block is centred on the visible curve line and kept 0.1
                                    // text heights off it toward the baseline.
                                    tmpPt = new Point3d((pts1.X + pts2.X) / 2, travno / 2 + 1000 * cw_flag / lineRArc + acrxEntryPoint.bandtxtheight * 0.1 + varOriginBand2.Y, 0);
                                }
                                else
                                {
                                    tmpPt = new Point3d((pts1.X + pts2.X) / 2, travno / 2 + 1000 * cw_flag / lineRArc - acrxEntryPoint.bandtxtheight * 0.1 + varOriginBand2.Y, 0);
                                }
                                textline.Location = tmpPt;
                                textline.Create(wd);
                            }

                            //切线段3
                            if ((endingsta1 >= ss) && (endingsta1 < se))
                            {
                                // Case 1 for the outgoing ramp: the EC lies in [ss, se). The ramp
                                // starts at full offset at the EC and ends on the baseline at the
                                // group end, or at the right edge when the group end is not before
                                // se.
                                pts1 = new Point3d(endingsta1 - ss + varOriginBand2.X, travno / 2 + 1000 * cw_flag / lineRArc + varOriginBand2.Y, 0);
                                if ((endingsta2 < se))
                                {
                                    pts2 = new Point3d(endingsta2 - ss + varOriginBand2.X, travno / 2 + varOriginBand2.Y, pts2.Z);
                                }
                                else
                                {
                                    pts2 = new Point3d(se - ss + varOriginBand2.X, pts2.Y, pts2.Z);
                                    if ((endingsta2 - endingsta1) == 0)
                                    {
                                        pts2 = new Point3d(pts2.X, travno / 2 + varOriginBand2.Y, pts2.Z);
                                    }
                                    else
                                    {
                                        // The right-edge height is the share of the drop still to
                                        // go, (end - se)/(end - EC) of the full offset. When the
                                        // end equals se this share is 0, which is the baseline.
                                        pts2 = new Point3d(pts2.X, travno / 2 + (endingsta2 - se) * (1000 * cw_flag / lineRArc) / (endingsta2 - endingsta1) + varOriginBand2.Y, pts2.Z);
                                    }
                                }
                            }
                            else if ((endingsta2 > ss) && (endingsta2 < se))
                            {
                                // Case 2: only the group end is inside the view. Example: EC 300,
                                // end 400, ss 350 and full offset 20 give 20*(400-350)/100 = 10 at
                                // the left edge.
                                if (endingsta2 - endingsta1 == 0)
                                {
                                    pts1 = new Point3d(pts1.X, travno / 2 + 1000 * cw_flag / lineRArc + varOriginBand2.Y, pts1.Z);
                                }
                                else
                                {
                                    pts1 = new Point3d(pts1.X, travno / 2 + (endingsta2 - ss) * (1000 * cw_flag / lineRArc) / (endingsta2 - endingsta1) + varOriginBand2.Y, pts1.Z);
                                }
                                pts1 = new Point3d(varOriginBand2.X, pts1.Y, 0);
                                pts2 = new Point3d(endingsta2 - ss + varOriginBand2.X, travno / 2 + varOriginBand2.Y, 0);
                            }
                            else if ((ss > endingsta1) && (se < endingsta2))
                            {
                                // Case 3: the view lies inside the outgoing ramp, so both edge
                                // heights are interpolated from the group end.
                                if (endingsta2 - endingsta1 == 0)
                                {
                                    pts1 = new Point3d(pts1.X, travno / 2 + 1000 * cw_flag / lineRArc + varOriginBand2.Y, pts1.Z);
                                    pts2 = new Point3d(pts2.X, travno / 2 + 1000 * cw_flag / lineRArc + varOriginBand2.Y, pts2.Z);
                                }
                                else
                                {
                                    pts1 = new Point3d(pts1.X, travno / 2 + (endingsta2 - ss) * (1000 * cw_flag / lineRArc) / (endingsta2 - endingsta1) + varOriginBand2.Y, pts1.Z);
                                    pts2 = new Point3d(pts2.X, travno / 2 + (endingsta2 - se) * (1000 * cw_flag / lineRArc) / (endingsta2 - endingsta1) + varOriginBand2.Y, pts2.Z);
                                }
                                pts1 = new Point3d(varOriginBand2.X, pts1.Y, 0);
                                pts2 = new Point3d(se - ss + varOriginBand2.X, pts2.Y, 0);
                            }
                            else
                            {
                                realdrawsline2 = false;
                            }
                            if (realdrawsline2)
                            {
                                Line myline = new Line(pts1, pts2);
                                myline.Layer = centerName;
                                myline.ColorIndex = color;
                                wd.Geometry.Draw(myline);
                                myline.Dispose();

                                double spilen2 = 0;
                                spilen2 = varSpiralOut.Length;
                                // With a real outgoing spiral, A and L are written along the ramp
                                // as for the incoming one. EC is placed beyond the curve level at
                                // the EC, and KE on the baseline at the group end, each only when
                                // that station lies in [ss, se).
                                if (spilen2 > 0)
                                {
                                    CMText textline1 = new CMText();
                                    textline1.Color = (UInt16)color;
                                    textline1.LayerName = centerName;
                                    textline1.Angle = 180 * Math.Atan((pts2.Y - pts1.Y) / (pts2.X - pts1.X)) / Math.PI;

                                    textline1.Align = 8;
                                    double seg4 = 0;
                                    seg4 = varSpiralOut.A;
                                    mtext = string.Empty;
                                    mtext = "A={0}";
                                    string flagfortext = string.Format(mtext, seg4.ToString("F3"));
                                    textline1.TextString = flagfortext;
                                    textline1.TextHeight = acrxEntryPoint.bandtxtheight;
                                    tmpPt = new Point3d((pts1.X + pts2.X) / 2, (pts2.Y + pts1.Y) / 2, tmpPt.Z);

                                    double Kk3 = (pts2.Y - pts1.Y) / (pts2.X - pts1.X);
                                    Point3d wenzi2 = new Point3d(tmpPt.X - acrxEntryPoint.bandtxtheight * 0.1 * Kk3 / Math.Sqrt(1 + Kk3 * Kk3), tmpPt.Y + acrxEntryPoint.bandtxtheight * 0.1 / Math.Sqrt(1 + Kk3 * Kk3), tmpPt.Z);
                                    textline1.Location = wenzi2;
                                    textline1.Create(wd);

                                    CMText textline2 = new CMText();
                                    textline2.Color = (UInt16)color;
                                    textline2.LayerName = centerName;
                                    textline2.Align = 2;
                                    textline2.Angle = 180 * Math.Atan((pts2.Y - pts1.Y) / (pts2.X - pts1.X)) / Math.PI;

                                    mtext = "L={0}";
                                    flagfortext = string.Format(mtext, spilen2.ToString("F3"));
                                    textline2.TextString = flagfortext;
                                    textline2.TextHeight = acrxEntryPoint.bandtxtheight;


                                    wenzi2 = new Point3d(tmpPt.X + acrxEntryPoint.bandtxtheight * 0.1 * Kk3 / Math.Sqrt(1 + Kk3 * Kk3), tmpPt.Y - acrxEntryPoint.bandtxtheight * 0.1 / Math.Sqrt(1 + Kk3 * Kk3), tmpPt.Z);
                                    textline2.Location = wenzi2;
                                    textline2.Create(wd);

                                    if ((endingsta1 >= ss) && (endingsta1 < se))
                                    {
                                        CMText textline = new CMText();
                                        textline.Color = (UInt16)color;
                                        textline.LayerName = centerName;
                                        mtext = "EC={0}";
                                        flagfortext = string.Format(mtext, acrxEntryPoint.getAheadSta(endingsta1, ref neweqs).ToString("F3"));
                                        textline.TextString = flagfortext;
                                        textline.TextHeight = acrxEntryPoint.bandtxtheight;
                                        if (lineRArc < 0)
                                        {
                                            textline.Align = 2;
                                            wenzi2 = new Point3d(pts1.X, pts1.Y - acrxEntryPoint.bandtxtheight * 0.1, wenzi2.Z);
                                        }
                                        else
                                        {
                                            textline.Align = 8;
                                            wenzi2 = new Point3d(pts1.X, pts1.Y + acrxEntryPoint.bandtxtheight * 0.1, wenzi2.Z);
                                        }
                                        textline.Location = wenzi2;
                                        textline.Create(wd);
                                    }

                                    if ((endingsta2 >= ss) && (endingsta2 < se))
                                    {
                                        CMText textline = new CMText();
                                        textline.Color = (UInt16)color;
                                        textline.LayerName = centerName;
                                        mtext = "KE={0}";
                                        flagfortext = string.Format(mtext, acrxEntryPoint.getAheadSta(endingsta2, ref neweqs).ToString("F3"));
                                        textline.TextString = flagfortext;
                                        textline.TextHeight = acrxEntryPoint.bandtxtheight;
                                        if (lineRArc < 0)
                                        {
                                            textline.Align = 8;
                                            // KE goes on the baseline, on the side away from the
                                            // curve line, mirroring KA at the group start.
                                            wenzi2 = new Point3d(pts2.X, travno / 2 + acrxEntryPoint.bandtxtheight * 0.1 + varOriginBand2.Y, wenzi2.Z);
                                        }
                                        else
                                        {
                                            textline.Align = 2;
                                            wenzi2 = new Point3d(pts2.X, travno / 2 - acrxEntryPoint.bandtxtheight * 0.1 + varOriginBand2.Y, wenzi2.Z);
                                        }
                                        textline.Location = wenzi2;
                                        textline.Create(wd);
                                    }

                                }
                                else
                                {
                                    // With a zero-length outgoing spiral, the ramp is the vertical
                                    // step at the group end. A single EC label with the group's
                                    // ending station is placed beyond the curve level there.
                                    CMText textline = new CMText();
                                    textline.Color = (UInt16)color;
                                    textline.LayerName = centerName;
                                    if (lineRArc < 0)
                                    {
                                        tmpPt = new Point3d(pts2.X, pts2.Y - acrxEntryPoint.bandtxtheight * 0.1, tmpPt.Z);
                                        textline.Align = 1;
                                    }
                                    else
                                    {
                                        tmpPt = new Point3d(pts2.X, pts2.Y + acrxEntryPoint.bandtxtheight * 0.1, tmpPt.Z);
                                        textline.Align = 7;
                                    }

                                    mtext = "EC={0}";
                                    string flagfortext = string.Format(mtext, acrxEntryPoint.getAheadSta(endingsta2, ref neweqs).ToString("F3"));

                                    textline.TextString = flagfortext;
                                    textline.TextHeight = acrxEntryPoint.bandtxtheight;
                                    textline.Location = tmpPt;
                                    textline.Create(wd);
                                }
                            }
                        }

                    }
                }

            }
        }
    }
}
