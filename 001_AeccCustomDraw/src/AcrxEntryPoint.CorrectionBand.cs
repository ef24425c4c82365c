/*
 * Draws a band in a Civil 3D profile view that marks each vertical curve of the finished-ground
 * profile. At every listed station along the curve it writes the vertical distance between the
 * grade tangents and the profile elevation. The method reads styles and profiles through helper
 * methods on the passed AcrxEntryPoint, then stores the band text height and format back into that
 * instance's fields. It then walks the profile's PVIs and draws box lines, ticks and rotated text
 * with WorldDraw. Curves are clipped to the visible station range of the view.
 */
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Exception = System.Exception;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AECC.Interop.Land;
using Autodesk.Civil.ApplicationServices;
using Microsoft.Win32;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.PlottingServices;
using System.Timers;
using AeccCustomDraw.Common;
using Autodesk.AutoCAD.DatabaseServices.Filters;

namespace AeccCustomDraw
{
    public partial class AcrxEntryPoint : DrawableOverrule
    {
        #region public void drawhoseichi( )
        //•вђіђ}‚М‚«‚њ‚Ї
        private static void drawhoseichi(AeccDisplayOrientation viewMode, IAeccProfileView profileView, int nBandIndex, Point3d varOriginBand, string titletxt, bool Is2009, WorldDraw wd, AcrxEntryPoint acrxEntryPoint)//ђЛ—Я‚М“Ї‚ў‚қђ}–К‚рђ}‰Б‚·‚й
        {
            IAeccProfileView pv = profileView;
            IAeccStationEquations pStaEq = pv.Parent.StationEquations;

            double dStationStart;
            double dStationEnd;

            double dBoxHeight = acrxEntryPoint.bandx / 2;


            // The view's own start and end stations are read first. The assignments below then
            // replace them with values run through the station equations, so later comparisons
            // work in the same station terms as the profile data.
            dStationStart = pv.StationStart;
            dStationEnd = pv.StationEnd;
            acrxEntryPoint.getBackSta(dStationEnd, ref pStaEq, false);
            acrxEntryPoint.getBackSta1(dStationStart, ref pStaEq, false);
            dStationStart = acrxEntryPoint.getBackSta1(dStationStart, ref pStaEq);
            dStationEnd = acrxEntryPoint.getBackSta(dStationEnd, ref pStaEq);
            // Keeps the start station from before any clamping. Every x coordinate below is
            // computed as station minus this value plus the band origin x, so clamping
            // dStationStart later does not shift drawn positions.
            double dOldStartSta = dStationStart;

            Point3d p = varOriginBand;
            AeccProfileViewBandSetItem pvbi = pv.BandSet.Item(nBandIndex);
            double dHeight = 0;

            // The band style height is passed through processunits, and the result becomes the box
            // height that sets where the top lines, the top ticks and the mid-height text go.
            dHeight = pvbi.BandStyle.Height;
            dBoxHeight = acrxEntryPoint.processunits(dHeight);

            IAeccDisplayStyle bandDisplay = null;
            IAeccDisplayStyle pStyleP = null;
            IAeccDisplayStyle pStyleA = null;
            IAeccBandTitleStyle pStyleT = null;
            IAeccProfile pProfile1 = null;
            IAeccProfile pProfile2 = null;

            String sText = String.Empty;

            // Fills the band display styles, the title text and the two profiles the band refers
            // to. The layer of pStyleA is used for every entity drawn here.
            acrxEntryPoint.getBandCommonStyle(profileView, nBandIndex, ref bandDisplay, ref pStyleP, ref pStyleA, ref pStyleT, ref titletxt, ref pProfile1, ref pProfile2);

            string ist_layer = pStyleA.Layer;

            // On the Is2009 path only the x of the origin is moved, to the view's x at the start
            // station with elevation 0. On the other path DrawObiFrame draws the frame and may
            // move p through the ref argument.
            if (Is2009 == true)
            {
                pv.FindXYAtStationAndElevation(dStationStart, 0, out double a, out double b, out object _);
                p = new Point3d(a, p.Y, p.Z);
            }
            else
            {
                acrxEntryPoint.DrawObiFrame(profileView, nBandIndex, ref p, wd, 6);
            }

            // This check comes after the frame is drawn, so with a missing profile the band shows
            // only its frame.
            if (pProfile1 == null || pProfile2 == null) { return; }

            int intcolor = 256;

            // The band display color is used for the long top and bottom box lines. intcolor2 from
            // getBandStyle is used for ticks and text.
            intcolor = bandDisplay.Color;

            int intcolor2 = 256;
            double dband2stylehyoji = acrxEntryPoint.bandtxtheight;
            String dband2strform = acrxEntryPoint.dbstrForm;
            // Reads the text color, text height and number format for the band. The height and
            // format are written back to the shared fields, so they persist on acrxEntryPoint
            // after this call and are the values used for all text below.
            acrxEntryPoint.getBandStyle(profileView, "profiledata", acrxEntryPoint.bandName,
            ref intcolor2, ref dband2stylehyoji, ref dband2strform);
            acrxEntryPoint.bandtxtheight = dband2stylehyoji;
            acrxEntryPoint.dbstrForm = dband2strform;

            List<double> PVIList = new List<double>();
            List<double> LChainagelist = new List<double>();
            List<STAPRO> sTAPROsList = new List<STAPRO>();

            // Only sTAPROsList is used afterwards. Each entry's oldval is a station at which a
            // tick and a value are drawn when it falls on a curve.
            acrxEntryPoint.getAllStation(profileView, pProfile1, pProfile2, ref PVIList, ref LChainagelist, ref sTAPROsList);


            string strChainageT = "L=1000.000";


            double dGosa = 1;
            // Measures the extents of a sample chainage string at the current band text height.
            Autodesk.AutoCAD.DatabaseServices.Extents2d eEx2 = AeccCustomDraw.Common.CADCommon.FromAcDbTextStyleAndExtents(strChainageT, acrxEntryPoint.bandtxtheight);


            double dStaTextW = eEx2.MaxPoint.X;
            dGosa = eEx2.MinPoint.X;


            // The finished-ground profile is chosen, preferring the first profile. If neither
            // profile is finished ground, nothing more is drawn.
            AeccProfileType aeccProfileType1 = pProfile1.Type;
            AeccProfileType aeccProfileType2 = pProfile2.Type;
            IAeccProfile pPFG = null;
            if (aeccProfileType1 == AeccProfileType.aeccFinishedGround)
            {
                pPFG = pProfile1;
            }
            else if (aeccProfileType2 == AeccProfileType.aeccFinishedGround)
            {
                pPFG = pProfile2;
            }
            else
            {
                return;
            }

            if (pPFG == null) { return; }
            double startsta1 = pPFG.StartingStation;
            double endsta1 = pPFG.EndingStation;

            IAeccProfilePVIs hvips1 = pPFG.PVIs;
            AeccProfilePVICurveType aeccVPCurvTypedd = AeccProfilePVICurveType.aeccNoCurve;


            int htcnt = hvips1.Count;
            int htbkmax = -1;
            // Walks every PVI, but only curve PVIs of the parabolic, circular or asymmetric type
            // reach the drawing code. For these, begin and end stations and elevations and the
            // incoming and outgoing grades are read.
            for (int bbk = 0; bbk < htcnt; bbk++)
            {
                double station1;

                IAeccProfilePVI hPVIdp = hvips1.Item(bbk);
                if (!(hPVIdp is IAeccProfilePVICurve))
                {
                    continue;
                }
                IAeccProfilePVICurve hvipc = (IAeccProfilePVICurve)hPVIdp;
                if (hvipc == null) { continue; }
                aeccVPCurvTypedd = hvipc.EntityType;
                double sta1 = 0;
                double hei1 = 0;
                double sta2 = 0;
                double hei2 = 0;
                double h1 = 0;
                double h2 = 0;
                if (aeccVPCurvTypedd == AeccProfilePVICurveType.aeccParabola)
                {
                    IAeccProfilePVICurveParabolic hPVIdlop = (IAeccProfilePVICurveParabolic)hPVIdp;
                    sta1 = hPVIdlop.BeginStation;
                    sta2 = hPVIdlop.EndStation;
                    hei1 = hPVIdlop.BeginElevation;
                    hei2 = hPVIdlop.EndElevation;
                    h1 = hPVIdlop.GradeIn;
                    h2 = hPVIdlop.GradeOut;

                }
                else if (aeccVPCurvTypedd == AeccProfilePVICurveType.aeccProfileArc)
                {
                    IAeccProfilePVICurveCircular hPVIdlop = (IAeccProfilePVICurveCircular)hPVIdp;
                    sta1 = hPVIdlop.BeginStation;
                    sta2 = hPVIdlop.EndStation;
                    hei1 = hPVIdlop.BeginElevation;
                    hei2 = hPVIdlop.EndElevation;
                    h1 = hPVIdlop.GradeIn;
                    h2 = hPVIdlop.GradeOut;


                }
                else if (aeccVPCurvTypedd == AeccProfilePVICurveType.aeccAsymmetric)
                {
                    IAeccProfilePVICurveAsymmetric hPVIdlop = (IAeccProfilePVICurveAsymmetric)hPVIdp;
                    sta1 = hPVIdlop.BeginStation;
                    sta2 = hPVIdlop.EndStation;
                    hei1 = hPVIdlop.BeginElevation;
                    hei2 = hPVIdlop.EndElevation;
                    h1 = hPVIdlop.GradeIn;
                    h2 = hPVIdlop.GradeOut;
                }
                else
                {
                    continue;
                }

                // Narrows the visible range to the finished-ground profile's extent. This runs
                // only once a drawable curve is reached and is idempotent on later passes.
                if (dStationStart < startsta1) { dStationStart = startsta1; }
                if (dStationEnd > endsta1) { dStationEnd = endsta1; }


                htbkmax++;

                // The PVI station splits the curve into the part governed by the incoming grade
                // and the part governed by the outgoing grade when the tangent elevation is
                // computed.
                station1 = hPVIdp.Station;


                Point3d demsp1 = new Point3d(0, 0, 0);
                Point3d demep1 = new Point3d(0, 0, 0);
                Point3d demmp1 = new Point3d(0, 0, 0);

                // Case one: the curve begins inside the visible range. The end is strict, so a
                // curve starting exactly at the end station is skipped. The drawn span runs from
                // sta1 to sta2, or to the visible end when sta2 lies outside.
                if (sta1 >= dStationStart && sta1 < dStationEnd)
                {
                    // Bottom box line at the band origin y. For example, with dOldStartSta 100,
                    // p.X 500 and sta1 120, it starts at x 520.
                    demsp1 = new Point3d(sta1 - dOldStartSta + p.X, p.Y + 0, 0);//DemLyЊЇ
                    demep1 = new Point3d(demep1.X, p.Y + 0, 0);
                    double sta2w = sta2;
                    if (sta2 >= dStationStart && sta2 <= dStationEnd)
                    {
                        demep1 = new Point3d(sta2 - dOldStartSta + p.X, demep1.Y, demep1.Z);
                    }
                    else
                    {
                        demep1 = new Point3d(dStationEnd - dOldStartSta + p.X, demep1.Y, demep1.Z);
                        sta2w = dStationEnd;
                    }
                    Line demline2 = new Line(demsp1, demep1);
                    demline2.ColorIndex = intcolor;

                    // Same span repeated at the top of the box, dBoxHeight above the origin.
                    demsp1 = new Point3d(demsp1.X, dBoxHeight + p.Y, 0);//DemLyЊЇ
                    demep1 = new Point3d(demep1.X, dBoxHeight + p.Y, 0);
                    Line demline3 = new Line(demsp1, demep1);
                    demline3.ColorIndex = intcolor;



                    demline2.Layer = ist_layer;
                    demline3.Layer = ist_layer;
                    // Entities are only drawn through WorldDraw each time this runs; nothing is
                    // added to the database.
                    wd.Geometry.Draw(demline2);
                    wd.Geometry.Draw(demline3);
                    // Only stations within the drawn span, inclusive at both ends, get a tick and
                    // a value.
                    for (int iempro = 0; iempro < sTAPROsList.Count; iempro++)
                    {
                        if (sTAPROsList[iempro].oldval >= sta1 && sTAPROsList[iempro].oldval <= sta2w)
                        {

                            demsp1 = new Point3d(sTAPROsList[iempro].oldval - dOldStartSta + p.X, p.Y, demsp1.Z);

                            // Short tick of length bandtxtjiku rising from the bottom line.
                            demep1 = new Point3d(demsp1.X, acrxEntryPoint.bandtxtjiku + p.Y, demep1.Z);
                            Line demline = new Line(demsp1, demep1);

                            // Matching tick hanging down from the top line, with the text placed
                            // midway between the two.
                            demsp1 = new Point3d(demsp1.X, dBoxHeight - acrxEntryPoint.bandtxtjiku + p.Y, 0);
                            demep1 = new Point3d(demep1.X, dBoxHeight + p.Y, demep1.Z);
                            Line demline1 = new Line(demsp1, demep1);


                            demmp1 = new Point3d(demsp1.X, dBoxHeight / 2 + p.Y, demmp1.Z);
                            MText mtext1 = new MText();
                            mtext1.ColorIndex = intcolor2;
                            mtext1.TextHeight = acrxEntryPoint.bandtxtheight;

                            double vhei2 = 0;
                            // Profile elevation at the station, compared below with the elevation
                            // on the straight grade tangents.
                            vhei2 = pPFG.ElevationAt(sTAPROsList[iempro].oldval);
                            string strbandstyC;
                            // The tangent elevation uses the incoming grade before the PVI, and
                            // after it adds the incoming grade to the PVI plus the outgoing grade
                            // beyond. Grades multiply station differences directly. Example: sta1
                            // 100, hei1 10, h1 0.02, PVI 150, h2 -0.01, station 175 gives 10 + 1 -
                            // 0.25 = 10.75. With a profile elevation of 10.60 the text shows 0.15
                            // in dbstrForm.
                            if (sTAPROsList[iempro].oldval < station1)
                            {
                                // At sta1 the tangent term is zero, so this branch gives the same
                                // value as the general formula below.
                                if (sTAPROsList[iempro].oldval == sta1)
                                {
                                    strbandstyC = string.Format(acrxEntryPoint.dbstrForm, Math.Abs(hei1 - vhei2));
                                    mtext1.Contents = strbandstyC;
                                }
                                else
                                {
                                    strbandstyC = string.Format(acrxEntryPoint.dbstrForm, Math.Abs(hei1 + ((sTAPROsList[iempro].oldval - sta1) * h1) - vhei2));
                                    mtext1.Contents = strbandstyC;
                                }
                            }
                            else if (sTAPROsList[iempro].oldval > station1)
                            {
                                strbandstyC = string.Format(acrxEntryPoint.dbstrForm, Math.Abs(hei1 + ((station1 - sta1) * h1) + ((sTAPROsList[iempro].oldval - station1) * h2) - vhei2));
                                mtext1.Contents = strbandstyC;
                            }
                            else
                            {
                                // Exactly at the PVI station only the incoming grade applies,
                                // giving the PVI elevation on the tangents.
                                strbandstyC = string.Format(acrxEntryPoint.dbstrForm, Math.Abs(hei1 + ((station1 - sta1) * h1) - vhei2));
                                mtext1.Contents = strbandstyC;
                            }

                            // The value is turned a quarter turn so it reads vertically, centred
                            // on the mid-height point at the station's x.
                            mtext1.Rotation = Math.PI / 2;

                            mtext1.Location = demmp1;
                            mtext1.Attachment = AttachmentPoint.MiddleCenter;


                            demline.Layer = ist_layer;
                            demline1.Layer = ist_layer;

                            demline.ColorIndex = intcolor2;
                            demline1.ColorIndex = intcolor2;
                            mtext1.Layer = ist_layer;
                            wd.Geometry.Draw(demline);
                            wd.Geometry.Draw(demline1);
                            wd.Geometry.Draw(mtext1);
                        }
                    }
                }
                else if (sta2 > dStationStart && sta1 < dStationEnd)
                {
                    double sta2w = Math.Min(sta2, dStationEnd);
                    // The x here starts at the clamped visible start. It still subtracts
                    // dOldStartSta, so it lines up with the case-one geometry.
                    demsp1 = new Point3d(dStationStart - dOldStartSta + p.X, p.Y + 0, 0);//DemLyЊЇ
                    demep1 = new Point3d(demep1.X, p.Y + 0, 0);
                    demep1 = new Point3d(sta2w - dOldStartSta + p.X, demep1.Y, demep1.Z);
                    Line demline2 = new Line(demsp1, demep1);
                    demline2.ColorIndex = intcolor;

                    demsp1 = new Point3d(demsp1.X, dBoxHeight + p.Y, 0);//DemLyЊЇ
                    demep1 = new Point3d(demep1.X, dBoxHeight + p.Y, 0);
                    Line demline3 = new Line(demsp1, demep1);
                    demline3.ColorIndex = intcolor;



                    demline2.Layer = ist_layer;
                    demline3.Layer = ist_layer;
                    wd.Geometry.Draw(demline2);
                    wd.Geometry.Draw(demline3);

                    // Stations are filtered from the visible start rather than sta1, so no tick
                    // falls left of the drawn span.
                    for (int iempro = 0; iempro < sTAPROsList.Count; iempro++)
                    {
                        if (sTAPROsList[iempro].oldval >= dStationStart && sTAPROsList[iempro].oldval <= sta2w)
                        {

                            demsp1 = new Point3d(sTAPROsList[iempro].oldval - dOldStartSta + p.X, p.Y, demsp1.Z);
                            demep1 = new Point3d(demsp1.X, acrxEntryPoint.bandtxtjiku + p.Y, demep1.Z);
                            Line demline = new Line(demsp1, demep1);


                            demsp1 = new Point3d(demsp1.X, dBoxHeight - acrxEntryPoint.bandtxtjiku + p.Y, 0);
                            demep1 = new Point3d(demep1.X, dBoxHeight + p.Y, 0);
                            Line demline1 = new Line(demsp1, demep1);
                            demmp1 = new Point3d(demsp1.X, dBoxHeight / 2 + p.Y, demmp1.Z);

                            MText mtext2 = new MText();
                            mtext2.ColorIndex = intcolor2;
                            mtext2.TextHeight = acrxEntryPoint.bandtxtheight;


                            double vhei2 = 0;
                            // Same tangent-versus-profile difference as in case one. The text is
                            // built the same way, so both branches must be changed together.
                            vhei2 = pPFG.ElevationAt(sTAPROsList[iempro].oldval);
                            string strbandstyC;
                            if (sTAPROsList[iempro].oldval < station1)
                            {
                                if (sTAPROsList[iempro].oldval == sta1)
                                {
                                    strbandstyC = string.Format(acrxEntryPoint.dbstrForm, Math.Abs(hei1 - vhei2));
                                    mtext2.Contents = strbandstyC;
                                }
                                else
                                {
                                    strbandstyC = string.Format(acrxEntryPoint.dbstrForm, Math.Abs(hei1 + ((sTAPROsList[iempro].oldval - sta1) * h1) - vhei2));
                                    mtext2.Contents = strbandstyC;
                                }
                            }
                            else if (sTAPROsList[iempro].oldval > station1)
                            {
                                strbandstyC = string.Format(acrxEntryPoint.dbstrForm, Math.Abs(hei1 + ((station1 - sta1) * h1) + ((sTAPROsList[iempro].oldval - station1) * h2) - vhei2));
                                mtext2.Contents = strbandstyC;
                            }
                            else
                            {
                                strbandstyC = string.Format(acrxEntryPoint.dbstrForm, Math.Abs(hei1 + ((station1 - sta1) * h1) - vhei2));
                                mtext2.Contents = strbandstyC;
                            }
                            // Rotation, attachment, layer and color match case one so the two
                            // clipping cases look identical.
                            mtext2.Rotation = Math.PI / 2;

                            mtext2.Location = demmp1;
                            mtext2.Attachment = AttachmentPoint.MiddleCenter;

                            demline.Layer = ist_layer;
                            demline1.Layer = ist_layer;

                            demline.ColorIndex = intcolor2;
                            demline1.ColorIndex = intcolor2;
                            mtext2.Layer = ist_layer;
                            wd.Geometry.Draw(demline);
                            wd.Geometry.Draw(demline1);
                            wd.Geometry.Draw(mtext2);
                        }
                    }
                }
            }
        }
        #endregion

    }
}
