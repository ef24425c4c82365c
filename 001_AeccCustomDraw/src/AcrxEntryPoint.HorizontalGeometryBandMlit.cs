/*
 * Draws a profile-view band that plots the alignment's horizontal geometry as a curvature diagram.
 * A level baseline at mid-band height spans the view's station range, and each alignment entity is
 * drawn against it: tangents lie on the baseline, arcs are level segments offset by 1000 ×
 * heightGap / radius, and spirals are sloped chords between the baseline and that offset. Stations
 * map one-to-one onto X from the band origin, so an entity is clipped to the view by replacing an
 * out-of-range station with the view's start or end, and on a spiral by scaling the offset in
 * proportion. A first pass over all entities picks heightGap so the largest arc offset fits the
 * band. A second pass draws lines through the WorldDraw geometry and labels through CMText. The
 * text height and number format are read from the AcrxEntryPoint instance, refreshed by
 * getBandStyle and written back before any label is made.
 */
using Autodesk.AutoCAD.GraphicsInterface;

using AcApp=Autodesk.AutoCAD.ApplicationServices.Application;
using AcDb=Autodesk.AutoCAD.DatabaseServices;
using AcGi=Autodesk.AutoCAD.GraphicsInterface;

using Autodesk.AutoCAD.DatabaseServices;

using System;
using Autodesk.AutoCAD.Geometry;

using Autodesk.AECC.Interop.Land;
using AeccCustomDraw.Logic;

namespace AeccCustomDraw
{
   
    public partial class AcrxEntryPoint : DrawableOverrule
    {

       
        /// <summary>
        /// Uses the profile view and band index to find stations, band height and styles, and sends
        /// every primitive to wd. The instance passed in supplies the helper conversions and
        /// receives the band's updated text height and format in its fields. If the shared style
        /// lookup throws, the method returns before anything is drawn.
        /// </summary>
        private static void DrawHeimen1(AeccDisplayOrientation viewMode, IAeccProfileView profileView, int nBandIndex,
           Point3d varOriginBand, string titletxt, bool Is2009, WorldDraw wd, AcrxEntryPoint acrxEntryPoint)
        {

            IAeccProfileView proView = profileView;
            // The alignment is the view's parent. Its station equations go to the station helpers,
            // and its entity collection drives both passes below.
            IAeccAlignment ali = proView.Parent;
            IAeccStationEquations stationEqus = ali.StationEquations;
            double startStat = proView.StationStart;
            double endStat = proView.StationEnd;
            acrxEntryPoint.getBackSta(endStat, ref stationEqus, false);
            acrxEntryPoint.getBackSta1(startStat, ref stationEqus, false);
            // Only the results of these two assignments are kept. startStat and endStat become the
            // view's start and end stations as returned by getBackSta1 and getBackSta. Every
            // entity station below is compared with them, and every X position is a station minus
            // startStat, so all must be in the same terms.
            startStat = acrxEntryPoint.getBackSta1(startStat, ref stationEqus);
            endStat = acrxEntryPoint.getBackSta(endStat, ref stationEqus);

            Point3d originBand = varOriginBand;
            AeccProfileViewBandSetItem eccProfileViewBandSetBandType = proView.BandSet.Item(nBandIndex);
            double dBandHeight = 0.0;
            dBandHeight = eccProfileViewBandSetBandType.BandStyle.Height;
            // The band height comes from the band style at nBandIndex and is passed through
            // processunits. Every vertical position below is measured from half of this value
            // above the band origin, which is where the baseline lies.
            double dfbandHeight = acrxEntryPoint.processunits(dBandHeight);

            IAeccDisplayStyle defaultDisplayStyle = null;
            IAeccDisplayStyle majorGridDisplayStyle = null;
            IAeccDisplayStyle textDisplayStyle = null;
            IAeccBandTitleStyle titleTextStyle = null;
            IAeccProfile constrProfile = null;
            IAeccProfile destProfile = null;
            try
            {
                // Fills the display styles and profiles by ref. The text display style supplies
                // the layer for every line and label drawn below. If the lookup throws, the method
                // returns with nothing drawn, not even the baseline.
                acrxEntryPoint.getBandCommonStyle(profileView, nBandIndex, ref defaultDisplayStyle, ref majorGridDisplayStyle, ref textDisplayStyle,
                                                        ref titleTextStyle, ref titletxt, ref constrProfile, ref destProfile);
            }
            catch(System.Exception e)
            {
                return;
            }
            string layerName = string.Empty;
            layerName = textDisplayStyle.Layer;
            // The band origin is fixed in one of two ways. With Is2009, the origin X moves to
            // where the profile view places startStat at elevation 0, and the passed Y and Z are
            // kept. Otherwise DrawObiFrame receives the origin by ref, so the origin used below is
            // whatever that call leaves in it.
            if (Is2009)
            {
                double x = 0;
                double y = 0;
                object rotation = null;
                profileView.FindXYAtStationAndElevation(startStat, 0, out x, out y, out rotation);
                originBand = new Point3d(x, originBand.Y, originBand.Z);
            }
            else
            {
                acrxEntryPoint.DrawObiFrame(profileView, nBandIndex, ref originBand, wd, 7);
            }

            // 256 is the AutoCAD ByLayer colour index. It stands as the colour if getBandStyle
            // leaves it unchanged; the text height and format likewise start from the instance
            // fields as defaults.
            int color = 256;
            double btxtheight = acrxEntryPoint.bandtxtheight;
            string strform = acrxEntryPoint.dbstrForm;
            // Reads the band's colour, text height and number format, given the band kind and
            // bandName, updating the three locals by ref.
            acrxEntryPoint.getBandStyle(profileView, "horizontalgeometry", acrxEntryPoint.bandName, ref color, ref btxtheight, ref strform);

            // Written back so the instance holds the style's values. Every label below reads
            // bandtxtheight from the instance, not from the local.
            acrxEntryPoint.bandtxtheight = btxtheight;
            acrxEntryPoint.dbstrForm = strform;

            // The baseline is a level line at half the band height, with length endStat -
            // startStat, so one station unit equals one drawing unit in X. Example: view stations
            // 1200 to 1700 from origin X 50 give a line from X 50 to X 550.
            Point3d startpt = new Point3d(0.0 + originBand.X, dfbandHeight / 2.0 + originBand.Y, 0.0);
            Point3d endpt = new Point3d(endStat - startStat + originBand.X, dfbandHeight / 2.0 + originBand.Y, 0.0);
            Line mainLine = new Line(startpt, endpt);
            mainLine.Layer = layerName;
            mainLine.ColorIndex = (int)color;
            wd.Geometry.Draw(mainLine);



            // The same collection serves both passes, and the arc branch resolves EntityBefore and
            // EntityAfter ids through it.
            IAeccAlignmentEntities ents = ali.Entities;
            int prevEntId = 0;
            int nextEntId = 0;

            AeccAlignmentEntityType PrevEntType = AeccAlignmentEntityType.aeccArc;
            AeccAlignmentEntityType NextEntType = AeccAlignmentEntityType.aeccArc;
            int alignentsCount = 0;
            int entType = 0;
            // This is the vertical scale for every curved entity: a radius R is drawn 1000 ×
            // heightGap / R away from the baseline. It starts at 10 and is only ever halved,
            // giving one value for the whole band.
            double heightGap = 10;
            alignentsCount = ents.Count;
            // First pass. Each plain arc and each arc inside a spiral-curve-spiral group can lower
            // heightGap, while tangents and standalone spirals leave it as is. So the smallest
            // such radius in the whole alignment sets the scale, whether or not that arc lies in
            // the view.
            for (entType = 0; entType < alignentsCount; entType++)
            {
                IAeccAlignmentEntity ent = ents.Item(entType);
                AeccAlignmentEntityType entity_im = ent.Type;
                if (entity_im == AeccAlignmentEntityType.aeccArc)
                {
                    IAeccAlignmentArc arc = (IAeccAlignmentArc)ent;
                    if (arc != null)
                    {
                        double radius = 0;
                        radius = arc.Radius;
                        // Halves until 1000 × heightGap / |radius| ≤ 0.45 × band height, which
                        // keeps the offset within 90% of the half-band on either side of the
                        // baseline. Example: band height 20 and radius 300 give the bound 300 × 18
                        // / 2000 = 2.7, so heightGap goes 10 → 5 → 2.5 and stops, and the offset
                        // is 1000 × 2.5 / 300 ≈ 8.33 ≤ 9.
                        while (Math.Abs(radius) < 1000.0 * heightGap * 2.0 / (dfbandHeight * 9.0 / 10)) { heightGap = heightGap / 2; }
                    }
                }
                else if (entity_im == AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup)
                {
                    // The group's central arc is tested the same way as a plain arc; the group's
                    // spirals are not tested.
                    IAeccAlignmentArc arc = ((IAeccAlignmentSCSGroup)ent).Arc;
                    if (arc != null)
                    {
                        double radius = 0;
                        radius = arc.Radius;
                        while (Math.Abs(radius) < 1000.0 * heightGap * 2.0 / (dfbandHeight * 9.0 / 10)) { heightGap = heightGap / 2; }
                    }
                }
            }

            // Second-pass state. tanStat and endTanStat hold the current entity's station range,
            // and tanpoint1 and tanpoint2 its clipped left and right drawing points. Each branch
            // overwrites X and Y before drawing, while Z can carry over from an earlier entity.
            double tanStat = 0;
            double endTanStat = 0;
            Point3d tanpoint1 = new Point3d();
            Point3d tanpoint2 = new Point3d();
            Point3d graphmidpoint = new Point3d();
            string strgraphlength;
            // Both points start on the baseline at the band origin.
            tanpoint1 = new Point3d(originBand.X, dfbandHeight / 2.0 + originBand.Y, originBand.Z);
            tanpoint2 = new Point3d(originBand.X, dfbandHeight / 2.0 + originBand.Y, originBand.Z);
            // Second pass. Each entity is tested against the view in four cases: it starts inside
            // the view, it ends inside the view, the view start falls inside it so it spans the
            // view, or none of these, in which case nothing is drawn for it.
            for (entType = 0; entType < alignentsCount; entType++)
            {
                IAeccAlignmentEntity ent = ents.Item(entType);
                AeccAlignmentEntityType entity_im = ent.Type;
                if (entity_im == AeccAlignmentEntityType.aeccTangent)//line
                {
                    IAeccAlignmentTangent line = (IAeccAlignmentTangent)ent;
                    if (line != null)
                    {
                        // A tangent adds no line of its own, since it lies on the baseline already
                        // drawn. It only gets labels centred over its visible part.
                        tanStat = line.StartingStation;
                        endTanStat = line.EndingStation;
                        bool bIsIn = false;
                        // Case 1: the tangent starts in [startStat, endStat). The left point is at
                        // its start, and the right point at its end or, if it runs past the view,
                        // at endStat. Example: view 1000–1500 and tangent 1400–1600 give X from
                        // origin + 400 to origin + 500.
                        if (tanStat >= startStat && tanStat < endStat)
                        {
                            tanpoint1 = new Point3d(tanStat - startStat + originBand.X, tanpoint1.Y, tanpoint1.Z);

                            if (endTanStat >= startStat && endTanStat <= endStat)
                            {
                                tanpoint2 = new Point3d(tanpoint1.X + endTanStat - tanStat, tanpoint2.Y, tanpoint2.Z);
                            }
                            else
                            {
                                tanpoint2 = new Point3d(tanpoint1.X + endStat - tanStat, tanpoint2.Y, tanpoint2.Z);
                            }
                            bIsIn = true;
                        }//out in this band rightside;
                        else if (endTanStat > startStat && endTanStat < endStat)
                        {
                            // Case 2: the tangent starts before the view but ends inside it. The
                            // left point is pinned to the origin, and the right point sits
                            // endTanStat - startStat from it.
                            bIsIn = true;
                            tanpoint1 = new Point3d(originBand.X, tanpoint1.Y, tanpoint1.Z);
                            tanpoint2 = new Point3d(tanpoint1.X + endTanStat - startStat, tanpoint2.Y, tanpoint2.Z);
                        }//out in this band leftside
                        else if (startStat > tanStat && startStat < endTanStat)
                        {
                            // Case 3: the tangent starts before the view and ends at or after its
                            // end, so both points are pinned to the view edges.
                            bIsIn = true;
                            tanpoint1 = new Point3d(originBand.X, tanpoint1.Y, tanpoint1.Z);
                            tanpoint2 = new Point3d(tanpoint1.X + endStat - startStat, tanpoint2.Y, tanpoint2.Z);
                        }//out
                        else
                        {
                            // The tangent lies wholly before or after the view, so no labels are
                            // made.
                            bIsIn = false;
                        }
                        if (bIsIn)
                        {
                            // Both points go back to baseline height, so the labels are placed
                            // relative to the baseline.
                            tanpoint2 = new Point3d(tanpoint2.X, dfbandHeight / 2.0 + originBand.Y, tanpoint2.Z);
                            tanpoint1 = new Point3d(tanpoint1.X, dfbandHeight / 2.0 + originBand.Y, tanpoint1.Z);
                            // A tangent is labelled with an infinite radius, 0.1 text height above
                            // the midpoint of its visible part. The length label sits the same
                            // distance below.
                            CMText textAt80 = new CMText
                            {
                                Color = (ushort)color,
                                LayerName = layerName,
                                Align = 8,
                                TextString = "R=∞",//Radius ∞ 
                                TextHeight = acrxEntryPoint.bandtxtheight
                            };
                            graphmidpoint = new Point3d((tanpoint1.X + tanpoint2.X) / 2.0, tanpoint1.Y + acrxEntryPoint.bandtxtheight * 0.1, graphmidpoint.Z);
                            textAt80.Location = graphmidpoint;
                            textAt80.Create(wd);

                            CMText textText = new CMText
                            {
                                LayerName = layerName,
                                Color = (ushort)color,
                                Align = 2
                            };
                            // This is the whole tangent's length, not the clipped part's, so a
                            // tangent cut by the view edge still shows its full length, to three
                            // decimals.
                            double length = 0;
                            length = line.Length;
                            strgraphlength = string.Format("L={0}", length.ToString("F3"));
                            textText.TextString = strgraphlength;
                            textText.TextHeight = acrxEntryPoint.bandtxtheight;
                            graphmidpoint = new Point3d(graphmidpoint.X, tanpoint1.Y - acrxEntryPoint.bandtxtheight * 0.1, graphmidpoint.Z);
                            textText.Location = graphmidpoint;
                            textText.Create(wd);
                        }
                    }
                    else
                    {
                        // An entity that yields no tangent is skipped without drawing.
                        continue;
                    }
                }
                else if (entity_im == AeccAlignmentEntityType.aeccArc)//arc
                {
                    IAeccAlignmentArc arc = (IAeccAlignmentArc)ent;
                    if (arc != null)
                    {
                        double radius = 0;
                        radius = arc.Radius;
                        tanStat = arc.StartingStation;
                        endTanStat = arc.EndingStation;
                        // The radius takes a sign from the direction: clockwise arcs keep it
                        // positive and draw above the baseline, and counter-clockwise arcs become
                        // negative and draw below it. Example: heightGap 2.5 and radius 250 give
                        // +10 clockwise and −10 counter-clockwise.
                        if (!arc.Clockwise)
                        {
                            radius = -1 * radius;
                        }
                        bool bIsIn = false;
                        // Case 1: the arc starts in the view. Besides the level segment drawn
                        // later, vertical steps join the baseline to the offset at the arc's
                        // visible ends. A step is drawn only where neither neighbouring entity is
                        // a spiral, because the spiral branch draws its own sloped chord ending at
                        // that station.
                        if (tanStat >= startStat && tanStat < endStat)
                        {
                            tanpoint1 = new Point3d(tanStat - startStat + originBand.X, tanpoint1.Y, tanpoint1.Z);
                            // When the arc also ends inside the view, a step is drawn at its end
                            // station as well as at its start.
                            if (endTanStat >= startStat && endTanStat <= endStat)//完全在内部
                            {
                                prevEntId = 0;
                                nextEntId = 0;
                                prevEntId = arc.EntityBefore;
                                nextEntId = arc.EntityAfter;
                                IAeccAlignmentEntity preEnt = null;
                                IAeccAlignmentEntity nextEnt = null;
                                // A neighbour id is looked up only when positive, and the next id
                                // only when it does not exceed the entity count. An id that fails
                                // these tests leaves that neighbour null.
                                if (prevEntId > 0)
                                {
                                    preEnt = ents.EntityAtId(prevEntId);
                                }
                                if (nextEntId <= alignentsCount && nextEntId > 0)
                                {
                                    nextEnt = ents.EntityAtId(nextEntId);
                                }
                                // A missing neighbour counts as an arc, which is not a spiral, so
                                // the step is drawn at an alignment end or beside a tangent or
                                // another arc.
                                PrevEntType = AeccAlignmentEntityType.aeccArc;
                                NextEntType = AeccAlignmentEntityType.aeccArc;
                                if (preEnt != null) { PrevEntType = preEnt.Type; }
                                if (nextEnt != null) { NextEntType = nextEnt.Type; }
                                tanpoint2 = new Point3d(tanpoint1.X + endTanStat - tanStat, tanpoint2.Y, tanpoint2.Z);
                                // The end step is a vertical line at the arc's end station,
                                // running from the signed offset height to the baseline.
                                startpt = new Point3d(endTanStat - startStat + originBand.X, dfbandHeight / 2.0 + 1000.0 * heightGap / radius + originBand.Y, startpt.Z);
                                endpt = new Point3d(startpt.X, dfbandHeight / 2.0 + originBand.Y, endpt.Z);
                                // Both neighbours are tested, so a spiral on either side
                                // suppresses this end step, not only a spiral after the arc.
                                if (PrevEntType != AeccAlignmentEntityType.aeccSpiral && NextEntType != AeccAlignmentEntityType.aeccSpiral)
                                {
                                    Line lineArc = new Line(startpt, endpt);
                                    lineArc.Layer = layerName;
                                    lineArc.ColorIndex = (int)color;
                                    wd.Geometry.Draw(lineArc);
                                }
                            }
                            else
                            {
                                // The arc runs past the view, so the right point is clipped to
                                // endStat and no end step is drawn.
                                tanpoint2 = new Point3d(tanpoint1.X + endStat - tanStat, tanpoint2.Y, tanpoint2.Z);
                            }
                            bIsIn = true;
                            // The step at the arc's start station is drawn whether or not the arc
                            // also ends in the view. The neighbour lookup repeats with the same
                            // rules and the same spiral test.
                            startpt = new Point3d(tanpoint1.X, dfbandHeight / 2.0 + 1000.0 * heightGap / radius + originBand.Y, startpt.Z);
                            endpt = new Point3d(tanpoint1.X, dfbandHeight / 2.0 + originBand.Y, endpt.Z);
                            prevEntId = 0;
                            nextEntId = 0;
                            prevEntId = arc.EntityBefore;
                            nextEntId = arc.EntityAfter;
                            IAeccAlignmentEntity preEnt2 = null;
                            IAeccAlignmentEntity nextEnt2 = null;
                            if (prevEntId > 0)
                            {
                                preEnt2 = ents.EntityAtId(prevEntId);
                            }
                            if (nextEntId <= alignentsCount && nextEntId > 0)
                            {
                                nextEnt2 = ents.EntityAtId(nextEntId);
                            }
                            PrevEntType = AeccAlignmentEntityType.aeccArc;
                            NextEntType = AeccAlignmentEntityType.aeccArc;
                            if (preEnt2 != null) { PrevEntType = preEnt2.Type; }
                            if (nextEnt2 != null) { NextEntType = nextEnt2.Type; }

                            if (PrevEntType != AeccAlignmentEntityType.aeccSpiral && NextEntType != AeccAlignmentEntityType.aeccSpiral)
                            {
                                Line linestart = new Line(startpt, endpt);
                                linestart.Layer = layerName;
                                linestart.ColorIndex = (int)color;
                                wd.Geometry.Draw(linestart);
                            }
                        }
                        else if (endTanStat > startStat && endTanStat < endStat)
                        {
                            // Case 2: the arc enters from the left. Only its end step can be
                            // visible, endTanStat - startStat from the origin, and the same
                            // neighbour test governs it.
                            bIsIn = true;
                            tanpoint1 = new Point3d(originBand.X, tanpoint1.Y, tanpoint1.Z);
                            tanpoint2 = new Point3d(tanpoint1.X + endTanStat - startStat, tanpoint2.Y, tanpoint2.Z);
                            startpt = new Point3d(endTanStat - startStat + originBand.X, dfbandHeight / 2.0 + 1000.0 * heightGap / radius + originBand.Y, startpt.Z);
                            endpt = new Point3d(startpt.X, dfbandHeight / 2.0 + originBand.Y, endpt.Z);
                            prevEntId = 0;
                            nextEntId = 0;
                            prevEntId = arc.EntityBefore;
                            nextEntId = arc.EntityAfter;
                            IAeccAlignmentEntity preEnt = null;
                            IAeccAlignmentEntity nextEnt = null;
                            if (prevEntId > 0)
                            {
                                preEnt = ents.EntityAtId(prevEntId);
                            }
                            if (nextEntId <= alignentsCount && nextEntId > 0)
                            {
                                nextEnt = ents.EntityAtId(nextEntId);
                            }
                            PrevEntType = AeccAlignmentEntityType.aeccArc;
                            NextEntType = AeccAlignmentEntityType.aeccArc;
                            if (preEnt != null) { PrevEntType = preEnt.Type; }
                            if (nextEnt != null) { NextEntType = nextEnt.Type; }
                            if (PrevEntType != AeccAlignmentEntityType.aeccSpiral && NextEntType != AeccAlignmentEntityType.aeccSpiral)
                            {
                                Line lineEnd = new Line(startpt, endpt);
                                lineEnd.Layer = layerName;
                                lineEnd.ColorIndex = color;
                                wd.Geometry.Draw(lineEnd);
                            }
                        }//out in this band leftside
                        else if (startStat > tanStat && startStat < endTanStat)
                        {
                            // Case 3: the arc covers the whole view. Only the level segment is
                            // drawn, from the origin to the view end, with no steps.
                            bIsIn = true;
                            tanpoint1 = new Point3d(originBand.X, tanpoint1.Y, tanpoint1.Z);
                            tanpoint2 = new Point3d(tanpoint1.X + endStat - startStat, tanpoint2.Y, tanpoint2.Z);
                        }//out
                        else
                        {
                            bIsIn = false;
                        }
                        if (bIsIn)
                        {
                            // Both points are reset to the baseline, and the offset chord below is
                            // raised or lowered from there.
                            tanpoint2 = new Point3d(tanpoint2.X, dfbandHeight / 2.0 + originBand.Y, tanpoint2.Z);
                            tanpoint1 = new Point3d(tanpoint1.X, dfbandHeight / 2.0 + originBand.Y, tanpoint1.Z);
                            // The offset chord runs level at the arc's offset height between the
                            // clipped ends.
                            startpt = new Point3d(tanpoint1.X, tanpoint1.Y + 1000.0 * heightGap / radius, startpt.Z);
                            endpt = new Point3d(tanpoint2.X, startpt.Y, endpt.Z);
                            Line arcline = new Line(startpt, endpt);
                            arcline.ColorIndex = (int)color;
                            arcline.Layer = layerName;
                            wd.Geometry.Draw(arcline);//draw the top chord of the graph

                            CMText radiusTest = new CMText
                            {
                                LayerName = layerName,
                                Color = (ushort)color,
                                Align = 8//ret
                            };
                            string strgraphradius;
                            // The label shows |radius|, so the sign only decides which side of the
                            // baseline the segment lies on.
                            strgraphradius = string.Format("R={0}", Math.Abs(radius).ToString("F3"));
                            radiusTest.TextString = strgraphradius;
                            radiusTest.TextHeight = acrxEntryPoint.bandtxtheight;
                            // Placed at the segment midpoint, 0.1 text height above the offset
                            // chord.
                            graphmidpoint = new Point3d((tanpoint1.X + tanpoint2.X) / 2.0, dfbandHeight / 2.0 + 1000.0 * heightGap / radius + acrxEntryPoint.bandtxtheight * 0.1 + originBand.Y, graphmidpoint.Z);
                            radiusTest.Location = graphmidpoint;
                            radiusTest.Create(wd);

                            //text in the chord
                            CMText lengthText = new CMText
                            {
                                LayerName = layerName,
                                Color = (ushort)color,
                                Align = 2,
                            };
                            double length = 0;
                            length = arc.Length;
                            strgraphlength = string.Format("L={0}", (length).ToString("F3"));
                            lengthText.TextString = strgraphlength;
                            lengthText.TextHeight = acrxEntryPoint.bandtxtheight;
                            // The length label sits 0.1 text height below the chord. As with
                            // tangents, the whole arc length is shown even when the arc is
                            // clipped.
                            graphmidpoint = new Point3d(graphmidpoint.X, dfbandHeight / 2.0 + 1000.0 * heightGap / radius - acrxEntryPoint.bandtxtheight * 0.1 + originBand.Y, graphmidpoint.Z);
                            lengthText.Location = graphmidpoint;
                            lengthText.Create(wd);

                        }

                    }
                    else
                    {
                        continue;
                    }
                }
                else if (entity_im == AeccAlignmentEntityType.aeccSpiral)
                {
                    // A standalone spiral is drawn as one straight chord from its straight end on
                    // the baseline to its curved end at the offset. The offset uses the radius at
                    // the curved end.
                    IAeccAlignmentSpiral spiral = (IAeccAlignmentSpiral)ent;
                    if (spiral != null)
                    {
                        AeccAlignmentSpiralDirectionType direc;
                        double spiradius = 0.0;
                        double spilength = 0.0;
                        double inradius = 0.0;
                        double outradius = 0.0;
                        double parameterA = 0.0;
                        int InOrOut = 0;//in_radius 0,out_radius 1;
                        spilength = spiral.Length; parameterA = spiral.A;
                        inradius = spiral.RadiusIn;
                        // An infinite radius is replaced
                        // by 0 and that end is taken as the straight end. When neither radius
                        // matches, InOrOut stays 0.
                        if (double.IsInfinity(inradius))
                        { inradius = 0; InOrOut = 0; }
                        // This is tested after the in radius, so an infinite out radius decides
                        // InOrOut even when the in radius was infinite too.
                        outradius = spiral.RadiusOut;
                        if (double.IsInfinity(outradius))
                        {
                            outradius = 0; InOrOut = 1;
                        }
                        direc = spiral.Direction;
                        tanStat = spiral.StartingStation;
                        endTanStat = spiral.EndingStation;
                        // InOrOut 0 means the spiral starts straight, so its curved end is the out
                        // end and spiradius takes the out radius; otherwise it takes the in
                        // radius. A left-turning spiral is negated, which matches the arc rule
                        // that counter-clockwise curves draw below the baseline.
                        if (InOrOut == 0)
                        {
                            if (direc == AeccAlignmentSpiralDirectionType.aeccAlignmentSpiralDirectionLeft)
                            {
                                spiradius = -1 * outradius;
                            }
                            else
                            {
                                spiradius = outradius;
                            }
                        }
                        else
                        {
                            if (direc == AeccAlignmentSpiralDirectionType.aeccAlignmentSpiralDirectionLeft)
                            {
                                spiradius = -1 * inradius;
                            }
                            else
                            {
                                spiradius = inradius;
                            }
                        }
                        bool bIsIn = false;
                        // Case 1: the spiral starts in the view. When it lies fully inside, the
                        // straight end sits on the baseline and the curved end at the full offset,
                        // and InOrOut decides which point is which.
                        if (tanStat >= startStat && tanStat < endStat)
                        {
                            tanpoint1 = new Point3d(tanStat - startStat + originBand.X, tanpoint1.Y, tanpoint1.Z);
                            if (endTanStat >= startStat && endTanStat <= endStat)
                            {
                                tanpoint2 = new Point3d(tanpoint1.X + endTanStat - tanStat, tanpoint2.Y, tanpoint2.Z);
                                // Straight start: tanpoint1 is on the baseline and tanpoint2 at
                                // the full offset. Example: heightGap 2.5 and spiradius 250 give a
                                // chord rising 10 units.
                                if (InOrOut == 0)
                                {
                                    tanpoint1 = new Point3d(tanpoint1.X, dfbandHeight / 2.0 + originBand.Y, tanpoint1.Z);
                                    tanpoint2 = new Point3d(tanpoint2.X, dfbandHeight / 2.0 + 1000.0 * heightGap / spiradius + originBand.Y, tanpoint2.Z);
                                }
                                else
                                {
                                    // Curved start: the ends swap, so the chord falls from the
                                    // full offset at the start to the baseline at the end.
                                    tanpoint2 = new Point3d(tanpoint2.X, dfbandHeight / 2.0 + originBand.Y, tanpoint2.Z);
                                    tanpoint1 = new Point3d(tanpoint1.X, dfbandHeight / 2.0 + 1000.0 * heightGap / spiradius + originBand.Y, tanpoint1.Z);
                                }
                            }
                            else
                            {
                                // The spiral runs past the right edge. The clipped end's offset is
                                // scaled by the fraction of the spiral's length inside the view,
                                // (endStat - tanStat) / (endTanStat - tanStat). Example: stations
                                // 100–200 with endStat 150 give half the offset.
                                tanpoint2 = new Point3d(tanpoint1.X + endStat - tanStat, tanpoint2.Y, tanpoint2.Z);
                                if (InOrOut == 0)
                                {
                                    tanpoint1 = new Point3d(tanpoint1.X, dfbandHeight / 2.0 + originBand.Y, tanpoint1.Z);
                                    tanpoint2 = new Point3d(tanpoint2.X, dfbandHeight / 2.0 + 1000.0 * heightGap / spiradius * (endStat - tanStat) / (endTanStat - tanStat) + originBand.Y, tanpoint2.Z);
                                }
                                else
                                {
                                    // Curved start with the end clipped. The right point keeps the
                                    // share of the spiral still beyond endStat, (endTanStat -
                                    // endStat) / (endTanStat - tanStat), because the offset falls
                                    // to zero at the straight end. Example: stations 100–200 with
                                    // endStat 150 give half the offset.
                                    tanpoint2 = new Point3d(tanpoint2.X, dfbandHeight / 2.0 + 1000.0 * heightGap / spiradius * (endTanStat - endStat) / (endTanStat - tanStat) + originBand.Y, tanpoint2.Z);
                                    tanpoint1 = new Point3d(tanpoint1.X, dfbandHeight / 2.0 + 1000.0 * heightGap / spiradius + originBand.Y, tanpoint1.Z);
                                }
                            }
                            bIsIn = true;
                        }//out in this band rightside;
                        else if (endTanStat > startStat && endTanStat < endStat)
                        {
                            bIsIn = true;
                            // Case 2: the spiral enters from the left. Its right end is fully
                            // visible, so that end gets an exact value and only the left end is
                            // scaled.
                            tanpoint1 = new Point3d(originBand.X, tanpoint1.Y, tanpoint1.Z);
                            tanpoint2 = new Point3d(tanpoint1.X + endTanStat - startStat, tanpoint2.Y, tanpoint2.Z);
                            if (InOrOut == 0)
                            {
                                // The spiral enters from the left. The clipped start's offset is
                                // scaled by the fraction of the spiral already passed at
                                // startStat.
                                tanpoint1 = new Point3d(tanpoint1.X, dfbandHeight / 2.0 + 1000.0 * heightGap / spiradius * (startStat - tanStat) / (endTanStat - tanStat) + originBand.Y, tanpoint1.Z);
                                tanpoint2 = new Point3d(tanpoint2.X, dfbandHeight / 2.0 + 1000.0 * heightGap / spiradius + originBand.Y, tanpoint2.Z);
                            }
                            else
                            {
                                tanpoint2 = new Point3d(tanpoint2.X, dfbandHeight / 2.0 + originBand.Y, tanpoint2.Z);
                                // Curved start entering from the left. The right end is on the
                                // baseline, and the left point keeps the share (endTanStat -
                                // startStat) / (endTanStat - tanStat). Example: stations 100–200
                                // with startStat 175 give a quarter of the offset.
                                tanpoint1 = new Point3d(tanpoint1.X, dfbandHeight / 2.0 + 1000.0 * heightGap / spiradius * (endTanStat - startStat) / (endTanStat - tanStat) + originBand.Y, tanpoint1.Z);
                            }
                        }//out in this band leftside
                        else if (startStat > tanStat && startStat < endTanStat)
                        {
                            bIsIn = true;
                            tanpoint1 = new Point3d(originBand.X, tanpoint1.Y, tanpoint1.Z);
                            tanpoint2 = new Point3d(tanpoint1.X + endStat - startStat, tanpoint2.Y, tanpoint2.Z);
                            if (InOrOut == 0)
                            {
                                // The spiral spans the whole view. Both ends are clipped, and each
                                // offset is scaled by its own fraction of the spiral length.
                                tanpoint1 = new Point3d(tanpoint1.X, dfbandHeight / 2.0 + 1000.0 * heightGap / spiradius * (startStat - tanStat) / (endTanStat - tanStat) + originBand.Y, tanpoint1.Z);
                                tanpoint2 = new Point3d(tanpoint2.X, dfbandHeight / 2.0 + 1000.0 * heightGap / spiradius * (endStat - tanStat) / (endTanStat - tanStat) + originBand.Y, tanpoint2.Z);
                            }
                            else
                            {
                                // Curved start across the whole view: both ends use the share of
                                // length remaining beyond them. Example: spiral 100–200 and view
                                // 120–180 give 0.8 of the offset on the left and 0.2 on the right.
                                tanpoint2 = new Point3d(tanpoint2.X, dfbandHeight / 2.0 + 1000.0 * heightGap / spiradius * (endTanStat - endStat) / (endTanStat - tanStat) + originBand.Y, tanpoint2.Z);
                                tanpoint1 = new Point3d(tanpoint1.X, dfbandHeight / 2.0 + 1000.0 * heightGap / spiradius * (endTanStat - startStat) / (endTanStat - tanStat) + originBand.Y, tanpoint1.Z);
                            }
                        }//out
                        else
                        {
                            bIsIn = false;
                        }
                        if (bIsIn)
                        {
                            // The chord joins the two computed points directly, so its slope is
                            // the offset difference over the visible station span.
                            startpt = new Point3d(tanpoint1.X, tanpoint1.Y, startpt.Z);
                            endpt = new Point3d(tanpoint2.X, tanpoint2.Y, endpt.Z);//draw the top chord of the graph
                            Line arcline = new Line(startpt, endpt);
                            arcline.ColorIndex = (int)color;
                            arcline.Layer = layerName;
                            wd.Geometry.Draw(arcline);
                            CMText AText = new CMText
                            {
                                LayerName = layerName,
                                Color = (ushort)color,
                                Align = 8//ret
                            };
                            string strgraphradius;
                            strgraphradius = string.Format("A={0}", Math.Abs(parameterA).ToString("F3"));
                            AText.TextString = strgraphradius;
                            // The label follows the chord: Angle is its slope converted to
                            // degrees. Math.Atan returns between −90° and 90°, so the text never
                            // turns upside down. Example: a chord rising 10 over 100 gives about
                            // 5.71°.
                            AText.Angle = 180 * Math.Atan((tanpoint2.Y - tanpoint1.Y) / (tanpoint2.X - tanpoint1.X)) / Math.PI;
                            AText.TextHeight = acrxEntryPoint.bandtxtheight;
                            graphmidpoint = new Point3d((tanpoint1.X + tanpoint2.X) / 2.0,
                                (tanpoint2.Y + tanpoint1.Y) / 2.0, graphmidpoint.Z);
                            double slopeOfChord = (tanpoint2.Y - tanpoint1.Y) / (tanpoint2.X - tanpoint1.X);
                            // (−m, 1) / √(1 + m²) is the unit normal on the upper side of a chord
                            // with slope m, so the A label sits 0.1 text height off the chord
                            // midpoint on that side. Example: m = 1 moves it by about (−0.0707,
                            // +0.0707) × text height.
                            Point3d pointAtText = new Point3d(
                                graphmidpoint.X - acrxEntryPoint.bandtxtheight * 0.1 * slopeOfChord / Math.Sqrt(1 + slopeOfChord * slopeOfChord),
                                graphmidpoint.Y + acrxEntryPoint.bandtxtheight * 0.1 / Math.Sqrt(1 + slopeOfChord * slopeOfChord),
                                graphmidpoint.Z);
                            AText.Location = pointAtText;
                            AText.Create(wd);

                            //text in the chord
                            CMText lengthText = new CMText
                            {
                                LayerName = layerName,
                                Color = (ushort)color,
                                Angle = 180 * Math.Atan((tanpoint2.Y - tanpoint1.Y) / (tanpoint2.X - tanpoint1.X)) / Math.PI,
                                Align = 2,
                            };
                            double length = 0;
                            length = spilength;
                            strgraphlength = string.Format("L={0}", length.ToString("F3"));
                            lengthText.TextString = strgraphlength;
                            lengthText.TextHeight = acrxEntryPoint.bandtxtheight;
                            // The length label takes the opposite normal, the same distance below
                            // the chord, and shows the whole spiral's length.
                            pointAtText = new Point3d(
                                              graphmidpoint.X + acrxEntryPoint.bandtxtheight * 0.1 * slopeOfChord / Math.Sqrt(1 + slopeOfChord * slopeOfChord),
                                              graphmidpoint.Y - acrxEntryPoint.bandtxtheight * 0.1 / Math.Sqrt(1 + slopeOfChord * slopeOfChord), graphmidpoint.Z);
                            lengthText.Location = pointAtText;
                            lengthText.Create(wd);
                        }
                    }
                    else//out
                    {
                        continue;
                    }
                }
                else if (entity_im == AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup)//SCS
                {
                    // A spiral-curve-spiral group is drawn as three parts in turn: the entry
                    // spiral from spiralStat to tanStat, the arc from tanStat to endTanStat, and
                    // the exit spiral from endTanStat to arcEndingStat. Each part is clipped on
                    // its own, and the group draws nothing unless all three members are present.
                    IAeccAlignmentSCSGroup sCSGroup = (IAeccAlignmentSCSGroup)ent;
                    if (sCSGroup != null)
                    {
                        IAeccAlignmentSpiral spiralIn = sCSGroup.SpiralIn;
                        IAeccAlignmentArc arc = sCSGroup.Arc;
                        IAeccAlignmentSpiral spiralOut = sCSGroup.SpiralOut;
                        if (spiralIn != null && spiralOut != null && arc != null)
                        {
                            double radius = 0.0;
                            radius = arc.Radius;
                            bool bIsInArc = true;
                            bool bIsInSpirIn = true;
                            bool bIsInSpirOut = true;
                            endTanStat = 0.0;
                            tanStat = 0.0;
                            // tanStat and endTanStat start as the group's ends. An entry spiral
                            // with length moves tanStat to where that spiral ends, and an exit
                            // spiral with length moves endTanStat to where it starts, so a
                            // zero-length spiral leaves its part with no station span.
                            tanStat = sCSGroup.StartingStation;
                            endTanStat = sCSGroup.EndingStation;
                            double outlength = 0.0;
                            double inlength = spiralIn.Length;
                            outlength = spiralOut.Length;
                            if (inlength > 0)
                            {
                                tanStat = spiralIn.EndingStation;
                                // The offset sign comes from the entry spiral's direction and is
                                // applied only when that spiral has length. A left turn draws
                                // below the baseline.
                                if (spiralIn.Direction == AeccAlignmentSpiralDirectionType.aeccAlignmentSpiralDirectionLeft)
                                {
                                    radius = radius * (-1);
                                }
                            }
                            if (outlength > 0)
                            {
                                endTanStat = spiralOut.StartingStation;
                            }
                            double spiralStat = 0.0;
                            double arcEndingStat = 0.0;
                            // spiralStat and arcEndingStat hold the group's own start and end
                            // stations, which bound the entry and exit spirals from outside.
                            spiralStat = sCSGroup.StartingStation;
                            arcEndingStat = sCSGroup.EndingStation;
                            #region spiralin
                            // Entry spiral, case 1: it starts in the view, on the baseline. If it
                            // also reaches tanStat inside the view, the right point is at the full
                            // arc offset there.
                            if (spiralStat >= startStat && spiralStat < endStat)
                            {
                                tanpoint1 = new Point3d(spiralStat - startStat + originBand.X, dfbandHeight / 2.0 + originBand.Y, 0);
                                if (tanStat >= startStat && tanStat < endStat)
                                {
                                    tanpoint2 = new Point3d(tanStat - startStat + originBand.X, dfbandHeight / 2.0 + 1000.0 * heightGap / radius + originBand.Y, tanpoint2.Z);
                                }
                                else//
                                {
                                    tanpoint2 = new Point3d(endStat - startStat + originBand.X, tanpoint2.Y, tanpoint2.Z);
                                    // Clipped at endStat, the offset grows linearly with station
                                    // from zero at spiralStat to full at tanStat, and the
                                    // zero-span test avoids dividing by a zero span. Example:
                                    // spiralStat 100, tanStat 160, full offset 12 and endStat 130
                                    // give 30 × 12 / 60 = 6.
                                    if (tanStat - spiralStat == 0)
                                    {
                                        tanpoint2 = new Point3d(tanpoint2.X, dfbandHeight / 2.0 + 1000.0 * heightGap / radius + originBand.Y, tanpoint2.Z);
                                    }
                                    else
                                    {
                                        tanpoint2 = new Point3d(tanpoint2.X, dfbandHeight / 2.0 + (endStat - spiralStat) * (1000.0 * heightGap / radius) / (tanStat - spiralStat) + originBand.Y, tanpoint2.Z);
                                    }
                                }
                            }//out in this band rightside;
                            else if (tanStat > startStat && tanStat < endStat)
                            {
                                // Case 2: the entry spiral ends in the view. The left point, at
                                // the origin, gets the share (startStat - spiralStat) / (tanStat -
                                // spiralStat) of the offset, and the right point gets the full
                                // offset at tanStat.
                                if (tanStat - spiralStat == 0)
                                {
                                    tanpoint1 = new Point3d(tanpoint1.X, dfbandHeight / 2.0 + 1000.0 * heightGap / radius + originBand.Y, tanpoint1.Z);
                                }
                                else
                                {
                                    tanpoint1 = new Point3d(tanpoint1.X, dfbandHeight / 2.0 + (startStat - spiralStat) * (1000.0 * heightGap / radius) / (tanStat - spiralStat) + originBand.Y, tanpoint1.Z);
                                }
                                // X is set after Y, so the interpolated height is kept when the
                                // point moves to the origin.
                                tanpoint1 = new Point3d(originBand.X, tanpoint1.Y, 0);//Y
                                tanpoint2 = new Point3d(tanStat - startStat + originBand.X, dfbandHeight / 2.0 + 1000.0 * heightGap / radius + originBand.Y, 0);
                            }//out in this band leftside
                            else if (startStat > spiralStat && startStat < tanStat)
                            {
                                // Case 3: the view lies inside the entry spiral. Each end is
                                // interpolated by its own station fraction and then pinned to its
                                // view edge.
                                if (tanStat - spiralStat == 0)
                                {
                                    tanpoint1 = new Point3d(tanpoint1.X, dfbandHeight / 2.0 + 1000.0 * heightGap / radius + originBand.Y, tanpoint1.Z);
                                    tanpoint2 = new Point3d(tanpoint2.X, dfbandHeight / 2.0 + 1000.0 * heightGap / radius + originBand.Y, tanpoint2.Z);
                                }
                                else
                                {
                                    tanpoint1 = new Point3d(tanpoint1.X, dfbandHeight / 2.0 + (startStat - spiralStat) * (1000.0 * heightGap / radius) / (tanStat - spiralStat) + originBand.Y, tanpoint1.Z);
                                    tanpoint2 = new Point3d(tanpoint2.X, dfbandHeight / 2.0 + (endStat - spiralStat) * (1000.0 * heightGap / radius) / (tanStat - spiralStat) + originBand.Y, tanpoint2.Z);
                                }
                                tanpoint1 = new Point3d(originBand.X, tanpoint1.Y, 0);
                                tanpoint2 = new Point3d(endStat - startStat + originBand.X, tanpoint2.Y, 0);
                            }//out
                            else
                            {
                                bIsInSpirIn = false;
                            }
                            if (bIsInSpirIn)
                            {
                                // The chord is drawn even for a zero-length entry spiral. In case
                                // 1 both points then share one X, which gives a vertical step at
                                // the group start from the baseline to the arc offset.
                                Line arcline = new Line(tanpoint1, tanpoint2);
                                arcline.Layer = layerName;
                                arcline.ColorIndex = (int)color;
                                wd.Geometry.Draw(arcline);
                                double spiralInLength = 0.0;
                                spiralInLength = spiralIn.Length;
                                // Labels are made only for a spiral with length. This also skips
                                // the vertical step above, whose slope would be undefined.
                                if (spiralInLength > 0)
                                {
                                    CMText AtText = new CMText
                                    {
                                        LayerName = layerName,
                                        Color = (ushort)color,
                                        Angle = 180 * Math.Atan((tanpoint2.Y - tanpoint1.Y) / (tanpoint2.X - tanpoint1.X)) / Math.PI,
                                        Align = 8//ret
                                    };
                                    double parameterA = 0.0;
                                    parameterA = spiralIn.A;
                                    string strgraphradius;
                                    strgraphradius = string.Format("A={0}", parameterA.ToString("F3"));
                                    AtText.TextString = strgraphradius;
                                    AtText.TextHeight = acrxEntryPoint.bandtxtheight;
                                    graphmidpoint = new Point3d((tanpoint1.X + tanpoint2.X) / 2.0,
                                                                (tanpoint2.Y + tanpoint1.Y) / 2.0, graphmidpoint.Z);
                                    double slopeOfChord = (tanpoint2.Y - tanpoint1.Y) / (tanpoint2.X - tanpoint1.X);
                                    Point3d pointAtText = new Point3d(
                                        graphmidpoint.X - acrxEntryPoint.bandtxtheight * 0.1 * slopeOfChord / Math.Sqrt(1 + slopeOfChord * slopeOfChord),
                                        graphmidpoint.Y + acrxEntryPoint.bandtxtheight * 0.1 / Math.Sqrt(1 + slopeOfChord * slopeOfChord),
                                        graphmidpoint.Z);
                                    AtText.Location = pointAtText;
                                    AtText.Create(wd);

                                    CMText lengthText = new CMText
                                    {
                                        LayerName = layerName,
                                        Color = (ushort)color,
                                        Align = 2,
                                        Angle = 180 * Math.Atan((tanpoint2.Y - tanpoint1.Y) / (tanpoint2.X - tanpoint1.X)) / Math.PI
                                    };
                                    strgraphlength = string.Format("L={0}", spiralInLength.ToString("F3"));
                                    lengthText.TextString = strgraphlength;
                                    lengthText.TextHeight = acrxEntryPoint.bandtxtheight;
                                    pointAtText = new Point3d(
                                    graphmidpoint.X + acrxEntryPoint.bandtxtheight * 0.1 * slopeOfChord / Math.Sqrt(1 + slopeOfChord * slopeOfChord),
                                    graphmidpoint.Y - acrxEntryPoint.bandtxtheight * 0.1 / Math.Sqrt(1 + slopeOfChord * slopeOfChord),
                                    graphmidpoint.Z);
                                    lengthText.Location = pointAtText;
                                    lengthText.Create(wd);
                                }
                            }
                            #endregion
                            #region arc
                            // Arc part: a level segment at the full offset between tanStat and
                            // endTanStat, clipped with the usual cases. An end exactly at endStat
                            // takes the clipped branch, which gives the same X.
                            if (tanStat >= startStat && tanStat < endStat)
                            {
                                tanpoint1 = new Point3d(tanStat - startStat + originBand.X, dfbandHeight / 2.0 + 1000.0 * heightGap / radius + originBand.Y, tanpoint1.Z);
                                if (endTanStat >= startStat && endTanStat < endStat)
                                {
                                    tanpoint2 = new Point3d(endTanStat - startStat + originBand.X, dfbandHeight / 2.0 + 1000.0 * heightGap / radius + originBand.Y, tanpoint2.Z);
                                }
                                else
                                {
                                    tanpoint2 = new Point3d(endStat - startStat + originBand.X, dfbandHeight / 2.0 + 1000.0 * heightGap / radius + originBand.Y, tanpoint2.Z);
                                }
                            }
                            else if (endTanStat > startStat && endTanStat < endStat)
                            {
                                // The arc enters from the left, so the segment starts at the
                                // origin at full offset height.
                                tanpoint1 = new Point3d(originBand.X,
                                dfbandHeight / 2.0 + 1000.0 * heightGap / radius + originBand.Y, 0.0);
                                tanpoint2 = new Point3d(endTanStat - startStat + originBand.X, dfbandHeight / 2.0 + 1000.0 * heightGap / radius + originBand.Y, 0.0);
                            }
                            else if (startStat > tanStat && startStat < endTanStat)
                            {
                                // The arc spans the view, so the segment runs across the whole
                                // band at full offset.
                                tanpoint1 = new Point3d(originBand.X,
                                dfbandHeight / 2.0 + 1000.0 * heightGap / radius + originBand.Y, 0.0);
                                tanpoint2 = new Point3d(endStat - startStat + originBand.X,
                                    dfbandHeight / 2.0 + 1000.0 * heightGap / radius + originBand.Y, 0.0);
                            }
                            else
                            {
                                bIsInArc = false;
                            }
                            if (bIsInArc)
                            {
                                Line arcline = new Line(tanpoint1, tanpoint2);
                                arcline.Layer = layerName;
                                arcline.ColorIndex = (int)color;
                                wd.Geometry.Draw(arcline);
                                CMText radiusText = new CMText
                                {
                                    LayerName = layerName,
                                    Color = (ushort)color,
                                    Align = 8
                                };
                                string strgraphradius;
                                // The R label shows |radius| 0.1 text height above the segment
                                // midpoint.
                                strgraphradius = string.Format("R={0}", Math.Abs(radius).ToString("F3"));
                                radiusText.TextString = strgraphradius;
                                graphmidpoint = new Point3d((tanpoint1.X + tanpoint2.X) / 2.0,
                                                            tanpoint1.Y + acrxEntryPoint.bandtxtheight * 0.1, graphmidpoint.Z);
                                radiusText.Location = graphmidpoint;
                                radiusText.TextHeight = acrxEntryPoint.bandtxtheight;
                                radiusText.Create(wd);

                                //text in the chord
                                CMText lengthText = new CMText
                                {
                                    Color = (ushort)color,
                                    LayerName = layerName,
                                    Align = 2
                                };
                                double length = 0;
                                // The L label shows the whole arc length, 0.1 text height below
                                // the segment, even when the arc is clipped.
                                length = arc.Length;
                                strgraphlength = string.Format("L={0}", length.ToString("F3"));
                                lengthText.TextString = strgraphlength;
                                graphmidpoint = new Point3d(graphmidpoint.X,
                                                            tanpoint1.Y - acrxEntryPoint.bandtxtheight * 0.1, graphmidpoint.Z);
                                lengthText.Location = graphmidpoint;
                                lengthText.TextHeight = acrxEntryPoint.bandtxtheight;
                                lengthText.Create(wd);
                            }
                            #endregion
                            #region spiralout
                            // Exit spiral: the mirror of the entry spiral, falling from the full
                            // offset at endTanStat to the baseline at arcEndingStat.
                            if (endTanStat >= startStat && endTanStat < endStat)
                            {
                                tanpoint1 = new Point3d(endTanStat - startStat + originBand.X,
                                                        dfbandHeight / 2.0 + 1000.0 * heightGap / radius + originBand.Y, 0.0);
                                if (arcEndingStat >= startStat && arcEndingStat < endStat)
                                {
                                    tanpoint2 = new Point3d(arcEndingStat - startStat + originBand.X,
                                                            dfbandHeight / 2.0 + originBand.Y, tanpoint2.Z);
                                }
                                else
                                {
                                    tanpoint2 = new Point3d(endStat - startStat + originBand.X, tanpoint2.Y, tanpoint2.Z);
                                    if (arcEndingStat - endTanStat == 0)
                                    {
                                        tanpoint2 = new Point3d(tanpoint2.X, dfbandHeight / 2.0 + originBand.Y, tanpoint2.Z);
                                    }
                                    else
                                    {
                                        // Clipped at endStat, the offset keeps the remaining share
                                        // (arcEndingStat - endStat) / (arcEndingStat -
                                        // endTanStat). Example: endTanStat 300, arcEndingStat 360,
                                        // full offset 12 and endStat 330 give 30 × 12 / 60 = 6.
                                        tanpoint2 = new Point3d(tanpoint2.X, dfbandHeight / 2.0 + (arcEndingStat - endStat) * (1000.0 * heightGap / radius) / (arcEndingStat - endTanStat) + originBand.Y, tanpoint2.Z);
                                    }
                                }
                            }//in this band rightside;
                            else if (arcEndingStat > startStat && arcEndingStat < endStat)
                            {
                                // Case 2: the exit spiral ends in the view. The left point, at the
                                // origin, gets the share (arcEndingStat - startStat) /
                                // (arcEndingStat - endTanStat), and the right point sits on the
                                // baseline at the group end.
                                if (arcEndingStat - endTanStat == 0)
                                {
                                    tanpoint1 = new Point3d(tanpoint1.X, dfbandHeight / 2.0 + 1000.0 * heightGap / radius + originBand.Y, tanpoint1.Z);
                                }
                                else
                                {
                                    tanpoint1 = new Point3d(tanpoint1.X, dfbandHeight / 2.0 + (arcEndingStat - startStat) * (1000.0 * heightGap / radius) / (arcEndingStat - endTanStat) + originBand.Y, tanpoint1.Z);
                                }
                                // X is set after Y, so the interpolated height survives the move
                                // to the origin.
                                tanpoint1 = new Point3d(originBand.X, tanpoint1.Y, 0.0);
                                tanpoint2 = new Point3d(arcEndingStat - startStat + originBand.X, dfbandHeight / 2.0 + originBand.Y, 0.0);
                            }
                            else if (startStat > endTanStat && endStat < arcEndingStat)
                            {
                                // Case 3: the view starts after endTanStat and ends before the
                                // group end. Both ends are interpolated, then pinned to the view
                                // edges.
                                if (arcEndingStat - endTanStat == 0)
                                {
                                    tanpoint1 = new Point3d(tanpoint1.X, dfbandHeight / 2.0 + 1000.0 * heightGap / radius + originBand.Y, tanpoint1.Z);
                                    tanpoint2 = new Point3d(tanpoint2.X, dfbandHeight / 2.0 + 1000.0 * heightGap / radius + originBand.Y, tanpoint2.Z);
                                }
                                else
                                {
                                    tanpoint1 = new Point3d(tanpoint1.X, dfbandHeight / 2.0 + (arcEndingStat - startStat) * (1000.0 * heightGap / radius) / (arcEndingStat - endTanStat) + originBand.Y, tanpoint1.Z);
                                    tanpoint2 = new Point3d(tanpoint2.X, dfbandHeight / 2.0 + (arcEndingStat - endStat) * (1000.0 * heightGap / radius) / (arcEndingStat - endTanStat) + originBand.Y, tanpoint2.Z);
                                }
                                tanpoint1 = new Point3d(originBand.X, tanpoint1.Y, 0.0);
                                tanpoint2 = new Point3d(endStat - startStat + originBand.X, tanpoint2.Y, 0.0);
                            }
                            else
                            {
                                bIsInSpirOut = false;
                            }
                            if (bIsInSpirOut)
                            {
                                // As with the entry spiral, a zero-length exit spiral in view
                                // gives a vertical step, here from the offset back to the baseline
                                // at the group end, and gets no labels.
                                Line arcline = new Line(tanpoint1, tanpoint2);
                                arcline.Layer = layerName;
                                arcline.ColorIndex = (int)color;
                                wd.Geometry.Draw(arcline);//draw the top chord of the graph

                                double spiralOutLength = 0.0;
                                spiralOutLength = spiralOut.Length;
                                if (spiralOutLength > 0)
                                {
                                    // The labels use the same chord-angle rotation as the entry
                                    // spiral's. The A label sits 0.1 text height off the chord on
                                    // its upper-side normal, and the length label is mirrored
                                    // below.
                                    CMText AtText = new CMText
                                    {
                                        LayerName = layerName,
                                        Color = (ushort)color,
                                        Angle = 180 * Math.Atan((tanpoint2.Y - tanpoint1.Y) / (tanpoint2.X - tanpoint1.X)) / Math.PI,
                                        Align = 8//ret
                                    };
                                    string strgraphradius;
                                    double parameterA = 0.0;
                                    parameterA = spiralOut.A;
                                    strgraphradius = string.Format("A={0}", parameterA.ToString("F3"));
                                    AtText.TextString = strgraphradius;
                                    AtText.TextHeight = acrxEntryPoint.bandtxtheight;
                                    graphmidpoint = new Point3d((tanpoint1.X + tanpoint2.X) / 2.0,
                                                                (tanpoint2.Y + tanpoint1.Y) / 2.0, graphmidpoint.Z);
                                    // The slope comes from the clipped chord, so when part of the
                                    // spiral is cut off, the label angle and offsets follow the
                                    // visible part.
                                    double slopeOfChord = (tanpoint2.Y - tanpoint1.Y) / (tanpoint2.X - tanpoint1.X);
                                    Point3d pointAtText = new Point3d(
                                        graphmidpoint.X - acrxEntryPoint.bandtxtheight * 0.1 * slopeOfChord / Math.Sqrt(1 + slopeOfChord * slopeOfChord),
                                        graphmidpoint.Y + acrxEntryPoint.bandtxtheight * 0.1 / Math.Sqrt(1 + slopeOfChord * slopeOfChord),
                                        graphmidpoint.Z);
                                    AtText.Location = pointAtText;
                                    AtText.Create(wd);

                                    CMText lengthText = new CMText
                                    {
                                        Color = (ushort)color,
                                        LayerName = layerName,
                                        Align = 2,
                                        Angle = 180 * Math.Atan((tanpoint2.Y - tanpoint1.Y) / (tanpoint2.X - tanpoint1.X)) / Math.PI
                                    };
                                    strgraphlength = string.Format("L={0}", spiralOutLength.ToString("F3"));
                                    lengthText.TextString = strgraphlength;
                                    lengthText.TextHeight = acrxEntryPoint.bandtxtheight;
                                    pointAtText = new Point3d(
                                    graphmidpoint.X + acrxEntryPoint.bandtxtheight * 0.1 * slopeOfChord / Math.Sqrt(1 + slopeOfChord * slopeOfChord),
                                    graphmidpoint.Y - acrxEntryPoint.bandtxtheight * 0.1 / Math.Sqrt(1 + slopeOfChord * slopeOfChord),
                                    graphmidpoint.Z);
                                    lengthText.Location = pointAtText;
                                    lengthText.Create(wd);
                                }
                            }
                            #endregion
                        }
                    }
                }

            }
        }
    }
}
