/*
 * Draws one band of a profile view: for each vertical curve on the finished-ground profile that
 * overlaps the view, it draws two horizontal lines spanning the curve and, at each station
 * collected by getAllStation inside that span, a pair of ticks and a rotated label with an
 * elevation. Elevations come from the curve's grade-in and grade-out tangents, not from the curve
 * itself. Styles, colors, the text format and the band frame come from helpers on the passed
 * AcrxEntryPoint. Two of them, getBandStyle and DrawObiFrame, write back into its fields or into
 * the corner point. All entities are drawn straight to the WorldDraw and are then disposed.
 */
using System;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.GraphicsInterface;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AECC.Interop.Land;
using Autodesk.AutoCAD.Runtime;
using AeccCustomDraw.Common;

namespace AeccCustomDraw
{
    public partial class AcrxEntryPoint : Autodesk.AutoCAD.GraphicsInterface.DrawableOverrule
    {
        /// <summary>
        /// viewMode is not read here. titletxt is passed by ref to getBandCommonStyle, but only
        /// this method's local copy can change.
        /// </summary>
        static void drawkarikimentaka(AeccDisplayOrientation viewMode, IAeccProfileView profileView, int nBandIndex, Point3d varOriginBand, string titletxt, bool Is2009, WorldDraw wd,AcrxEntryPoint acrxEntryPoint)
        {
            IAeccProfileView pfv = profileView;
            IAeccAlignment aln = pfv.Parent;
            IAeccStationEquations alnse = aln.StationEquations;
            // halfBh is replaced below by processunits of the band style height. From then on it
            // is the vertical offset of the band's upper line.
            double halfBh = acrxEntryPoint.bandx / 2.0;

            double stf = pfv.StationStart;
            double enf = pfv.StationEnd;

            // These first calls pass false and discard their results; the station bounds are only
            // reassigned by the next pair of calls.
            acrxEntryPoint.getBackSta(enf, ref alnse, false);
            acrxEntryPoint.getBackSta1(stf, ref alnse, false);

            // stf and enf become the converted start and end stations of the view, and they bound
            // all clipping below.
            stf = acrxEntryPoint.getBackSta1(stf, ref alnse);
            enf = acrxEntryPoint.getBackSta(enf, ref alnse);

            // BasoxS keeps the view's start value even after stf is clamped later. X positions are
            // therefore always measured from the view start: with BasoxS=100 and corner X=500,
            // station 140 maps to X=540.
            double BasoxS = stf;
            Point3d vptCorner = varOriginBand;
            AeccProfileViewBandSetItem bsi = pfv.BandSet.Item(nBandIndex);
            //バンドの高さ      

            double heighttext = 0;
            heighttext = bsi.BandStyle.Height;
            halfBh = acrxEntryPoint.processunits(heighttext);

            IAeccDisplayStyle basestyle = null;
            IAeccDisplayStyle profilestyle = null;
            IAeccDisplayStyle tickmarkstyle = null;
            IAeccBandTitleStyle titlestyle = null;
            IAeccProfile exgProf = null;
            IAeccProfile finProf = null;
            // Fills the display styles, the title style and text, and the two profiles by ref.
            // tickmarkstyle, basestyle and both profiles are dereferenced or checked below.
            acrxEntryPoint.getBandCommonStyle(profileView, nBandIndex, ref basestyle, ref profilestyle, ref tickmarkstyle, ref titlestyle, ref titletxt, ref exgProf, ref finProf);

            string layername = string.Empty;
            layername = tickmarkstyle.Layer;

            // In the 2009 path the corner X is taken from the view's own station/elevation mapping
            // at stf, and Y and Z are kept. Otherwise DrawObiFrame draws the band frame and may
            // move vptCorner, since it receives it by ref.
            if (Is2009)
            {
                double ptX, ptY;
                object stationEquation;
                profileView.FindXYAtStationAndElevation(stf, 0, out ptX, out ptY, out stationEquation);
                vptCorner = new Point3d(ptX, vptCorner.Y, vptCorner.Z);
            }
            else
            {
                acrxEntryPoint.DrawObiFrame(profileView, nBandIndex, ref vptCorner, wd, 6);
            }

            // The frame has already been drawn when this return is taken.
            if (exgProf == null || finProf == null) return;

            // Nothing more is drawn unless the alignment owns at least one existing-ground
            // profile, whichever profiles the band itself uses.
            IAeccProfiles prfs = aln.Profiles;
            int bl = 0;
            int len = prfs.Count;
            for (int i = 0; i < len; i++)
            {
                if (prfs.Item(i).Type == AeccProfileType.aeccExistingGround)
                {
                    bl = 1;
                    break;
                }
            }

            if (bl == 0) return;

            // sh, the base style color, is used for the horizontal lines. colornumber2 is used for
            // the ticks and labels.
            short sh = 256;
            sh = (short)basestyle.Color;
            int colornumber2 = 256;
            double double3 = acrxEntryPoint.bandtxtheight;
            //寸法線のdouble
            string strformat3 = acrxEntryPoint.dbstrForm;
            // getBandStyle may override the label color, text height and format string. The height
            // and format are stored back into acrxEntryPoint, so later draws through that object
            // start from these values.
            acrxEntryPoint.getBandStyle(profileView, "profiledata", acrxEntryPoint.bandName, ref colornumber2, ref double3, ref strformat3);
            //寸法線のdouble
            acrxEntryPoint.bandtxtheight = double3;
            acrxEntryPoint.dbstrForm = strformat3;


            List<double> ls = new List<double>();
            List<double> ls1 = new List<double>();
            List<AcrxEntryPoint.STAPRO> ls2 = new List<AcrxEntryPoint.STAPRO>();
            // Only the oldval of each entry in ls2 is used below, as the stations where ticks and
            // labels go.
            acrxEntryPoint.getAllStation(profileView, exgProf, finProf, ref ls, ref ls1, ref ls2);

            string corlutx = "L=1000.000";
            double textHeight = 1;

            Extents2d extents2 =Common.CADCommon.FromAcDbTextStyleAndExtents(corlutx, acrxEntryPoint.bandtxtheight);
            double damux = extents2.MaxPoint.X;
            double damux1 = extents2.MinPoint.X;
            double stock = stf;
            double endock = enf;
            // exgProf is checked first, so if both are finished ground, exgProf is used. If
            // neither is, the band gets no curve content.
            AeccProfileType prop1 = exgProf.Type;
            AeccProfileType prop2 = finProf.Type;
            IAeccProfile prof1 = null;
            if (prop1 == AeccProfileType.aeccFinishedGround)
            {
                prof1 = exgProf;
            }
            else if (prop2 == AeccProfileType.aeccFinishedGround)
            {
                prof1 = finProf;
            }
            else
            {
                return;
            }
            IAeccProfilePVIs pvis = prof1.PVIs;
            int nedPVINum = pvis.Count;

            // The profile's own station range is used to clamp stf and enf inside the loop, so
            // nothing is drawn outside the profile.
            stock = prof1.StartingStation;
            endock = prof1.EndingStation;

            int bnnn = -1;
            // Only curve PVIs of the parabolic, circular or asymmetric types are handled. All
            // other PVIs are skipped by the continue.
            for (int i = 0; i < nedPVINum; i++)
            {
                IAeccProfilePVI aecProfilePVI = pvis.Item(i);
                if (aecProfilePVI is IAeccProfilePVICurve)
                {
                    IAeccProfilePVICurve arcPVI = (IAeccProfilePVICurve)aecProfilePVI;
                    if (arcPVI != null)
                    {
                        AeccProfilePVICurveType arcPVIType = arcPVI.EntityType;
                        double dElevation11, dElevation22, dStation1, dStation2, dIn, dOut1;
                        if (arcPVIType == AeccProfilePVICurveType.aeccParabola)
                        {
                            IAeccProfilePVICurveParabolic arcParabolic = (IAeccProfilePVICurveParabolic)arcPVI;
                            dStation1 = arcParabolic.BeginStation;
                            dStation2 = arcParabolic.EndStation;
                            dElevation11 = arcParabolic.BeginElevation;
                            dElevation22 = arcParabolic.EndElevation;
                            dIn = arcParabolic.GradeIn;
                            dOut1 =  arcParabolic.GradeOut;
                        }
                        else if (arcPVIType == AeccProfilePVICurveType.aeccProfileArc)
                        {
                            IAeccProfilePVICurveCircular arcParabolic = (IAeccProfilePVICurveCircular)arcPVI;
                            dStation1 = arcParabolic.BeginStation;
                            dStation2 = arcParabolic.EndStation;
                            dElevation11 = arcParabolic.BeginElevation;
                            dElevation22 = arcParabolic.EndElevation;
                            dIn = arcParabolic.GradeIn;
                            dOut1 = arcParabolic.GradeOut;
                        }
                        else if (arcPVIType == AeccProfilePVICurveType.aeccAsymmetric)
                        {
                            IAeccProfilePVICurveAsymmetric asycPVI = (IAeccProfilePVICurveAsymmetric)arcPVI;
                            dStation1 = asycPVI.BeginStation;
                            dStation2 = asycPVI.EndStation;
                            dElevation11 = asycPVI.BeginElevation;
                            dElevation22 = asycPVI.EndElevation;
                            dIn = asycPVI.GradeIn;
                            dOut1 = asycPVI.GradeOut;
                        }
                        else
                        {
                            continue;
                        }
                        // The clamp is repeated for every curve but changes the values only once.
                        // BasoxS is not clamped, so X offsets stay relative to the view start.
                        if (stf < stock)
                        {
                            stf = stock;
                        }
                        if (enf > endock)
                        {
                            enf = endock;
                        }
                        bnnn++;
                        string sdd;
                        Point3d ptCorner = new Point3d(0, 0, 0);
                        Point3d cnt = new Point3d(0, 0, 0);
                        Point3d sss = new Point3d(0, 0, 0);          
                        // ded12 is the PVI station. It splits each curve into a grade-in part and
                        // a grade-out part for the labels.
                        double ded12 = arcPVI.Station;
                        double ded11 = arcPVI.Elevation;
                        // Curves starting inside the view are drawn from their start to their end,
                        // or to the view end if the end lies past it. Curves that start before the
                        // view fall to the next branch and are drawn from the view start to their
                        // end, or to the view end.
                        if (dStation1 >= stf && dStation1 < enf)
                        {
                            //line
                            ptCorner = new Point3d(dStation1 - BasoxS + vptCorner.X, vptCorner.Y, 0);
                            cnt = new Point3d(cnt.X, vptCorner.Y, 0);
                            double dSt3 = dStation2;
                            // dSt3 is the clipped end station. It limits which stations get ticks,
                            // so labels never pass the view end.
                            if (dStation2 >= stf && dStation2 <= enf)
                                cnt = new Point3d(dStation2 - BasoxS + vptCorner.X, cnt.Y, cnt.Z);
                            else
                            {
                                cnt = new Point3d(enf - BasoxS + vptCorner.X, cnt.Y, cnt.Z);
                                dSt3 = enf;
                            }
                            // lin lies on the band's base line and lin1 lies halfBh above it. Both
                            // run over the same X range and both use the base style color.
                            Line lin = new Line(ptCorner, cnt);
                            lin.ColorIndex = sh;
                            ptCorner = new Point3d(ptCorner.X, halfBh + vptCorner.Y, 0);
                            cnt = new Point3d(cnt.X, halfBh + vptCorner.Y, 0);
                            Line lin1 = new Line(ptCorner, cnt);
                            lin1.ColorIndex = sh;

                            //layer
                            lin.Layer = layername;
                            lin1.Layer = layername;

                            wd.Geometry.Draw(lin);
                            wd.Geometry.Draw(lin1);
                            lin.Dispose();
                            lin1.Dispose();

                            // The closed range [dStation1, dSt3] takes in stations exactly at the
                            // curve start and the clipped end.
                            for (int i01 = 0; i01 < ls2.Count; i01++)
                            {
                                if (ls2[i01].oldval >= dStation1 && ls2[i01].oldval <= dSt3)
                                {
                                    // The lower tick rises bandtxtjiku from the base line, the
                                    // upper tick hangs bandtxtjiku down from the top line, and the
                                    // label sits at mid-height between them.
                                    ptCorner = new Point3d(ls2[i01].oldval - BasoxS + vptCorner.X, vptCorner.Y, ptCorner.Z);

                                    cnt = new Point3d(ptCorner.X, acrxEntryPoint.bandtxtjiku + vptCorner.Y, cnt.Z);
                                    Line lin2 = new Line(ptCorner, cnt);

                                    ptCorner = new Point3d(ptCorner.X, halfBh - acrxEntryPoint.bandtxtjiku + vptCorner.Y, 0);
                                    cnt = new Point3d(cnt.X, halfBh + vptCorner.Y, 0);
                                    Line lin3 = new Line(ptCorner, cnt);

                                    sss = new Point3d(ptCorner.X, halfBh / 2 + vptCorner.Y, sss.Z);
                                    MText mtext = new MText();
                                    mtext.ColorIndex = colornumber2;
                                    mtext.TextHeight = acrxEntryPoint.bandtxtheight;
                                    // A station before the PVI takes its elevation on the incoming
                                    // tangent, dElevation11 plus distance times dIn. The grade is
                                    // multiplied straight by the station distance.
                                    if (ls2[i01].oldval < ded12)
                                    {
                                        // At the exact curve start the begin elevation is used
                                        // unchanged, which equals the formula result at zero
                                        // distance.
                                        if (ls2[i01].oldval == dStation1)
                                        {
                                            sdd = string.Format(acrxEntryPoint.dbstrForm, dElevation11);
                                        }
                                        else
                                        {
                                            double belocation;
                                            belocation = dElevation11 + (ls2[i01].oldval - dStation1) * dIn;
                                            sdd = string.Format(acrxEntryPoint.dbstrForm, belocation );
                                        }
                                    }
                                    else if (ls2[i01].oldval > ded12)
                                    {
                                        double belocation;
                                        // After the PVI, the elevation climbs dIn up to the PVI
                                        // and then dOut1 beyond it. With begin elevation 10, curve
                                        // start 100, PVI 150, dIn 0.02, dOut1 -0.01 and station
                                        // 170, the label value is 10 + 1.0 - 0.2 = 10.8.
                                        belocation = dElevation11 + (ded12 - dStation1) * dIn + (ls2[i01].oldval - ded12) * dOut1;

                                        sdd = string.Format(acrxEntryPoint.dbstrForm, belocation);
                                    }
                                    else
                                    {
                                        double belocation;
                                        // Exactly at the PVI station only the incoming tangent is
                                        // used, which gives the tangent intersection elevation.
                                        belocation = dElevation11 + (ded12 - dStation1) * dIn;

                                        sdd = string.Format(acrxEntryPoint.dbstrForm, belocation);
                                    }
                                    mtext.Contents = sdd;
                                    // A rotation of 90 degrees with middle-center attachment keeps
                                    // the text centered on the station's vertical line.
                                    mtext.Rotation = Math.PI / 2;
                                    mtext.Location = sss;
                                    mtext.Attachment = AttachmentPoint.MiddleCenter;
                                    lin2.Layer = layername;
                                    lin3.Layer = layername;
                                    lin2.ColorIndex = colornumber2;
                                    lin3.ColorIndex = colornumber2;
                                    mtext.Layer = layername;
                                    // The entities are never added to a database. They exist only
                                    // to be drawn, and each one is disposed right after its Draw
                                    // call.
                                    wd.Geometry.Draw(lin2);
                                    wd.Geometry.Draw(lin3);
                                    wd.Geometry.Draw(mtext);
                                    lin2.Dispose();
                                    lin3.Dispose();
                                    mtext.Dispose();

                                }
                            }
                        }
                        else if (dStation2 > stf && dStation1 < enf)
                        {
                            // dSt2w is the curve end clipped to the view end. The lines run from
                            // the view start to this point.
                            double dSt2w = Math.Min(dStation2, enf);
                            //line
                            ptCorner = new Point3d(stf - BasoxS + vptCorner.X, vptCorner.Y, 0);
                            cnt = new Point3d(dSt2w - BasoxS + vptCorner.X, vptCorner.Y, 0);
                            Line lin = new Line(ptCorner, cnt);
                            lin.ColorIndex = sh;
                            ptCorner = new Point3d(ptCorner.X, halfBh + vptCorner.Y, 0);
                            cnt = new Point3d(cnt.X, halfBh + vptCorner.Y, 0);
                            Line lin1 = new Line(ptCorner, cnt);
                            lin1.ColorIndex = sh;

                            //layer
                            lin.Layer = layername;
                            lin1.Layer = layername;
                            wd.Geometry.Draw(lin);
                            wd.Geometry.Draw(lin1);
                            lin.Dispose();
                            lin1.Dispose();
                            for (int i1 = 0; i1 < ls2.Count; i1++)
                            {
                                // Stations are filtered from stf rather than from the curve start,
                                // so ticks before the view are left out.
                                if (ls2[i1].oldval >= stf && ls2[i1].oldval <= dSt2w)
                                {
                                    ptCorner = new Point3d(ls2[i1].oldval - BasoxS + vptCorner.X, vptCorner.Y, 0);

                                    cnt = new Point3d(ptCorner.X, acrxEntryPoint.bandtxtjiku + vptCorner.Y, 0);
                                    Line lin2 = new Line(ptCorner, cnt);

                                    ptCorner = new Point3d(ptCorner.X, halfBh - acrxEntryPoint.bandtxtjiku + vptCorner.Y, 0);
                                    cnt = new Point3d(cnt.X, halfBh + vptCorner.Y, 0);
                                    Line lin3 = new Line(ptCorner, cnt);

                                    sss = new Point3d(ptCorner.X, halfBh / 2 + vptCorner.Y, sss.Z);
                                    MText mtext = new MText();
                                    mtext.ColorIndex = colornumber2;
                                    mtext.TextHeight = acrxEntryPoint.bandtxtheight;
                                    // The labels use the same tangent formulas as the first
                                    // branch, still measured from dStation1 even though it lies
                                    // before the view.
                                    if (ls2[i1].oldval < ded12)
                                    {
                                        if (ls2[i1].oldval == dStation1)
                                        {
                                            sdd = string.Format(acrxEntryPoint.dbstrForm, dElevation11);
                                        }
                                        else
                                        {
                                            double belocation;
                                            belocation = dElevation11 + (ls2[i1].oldval - dStation1) * dIn;
                                            sdd = string.Format(acrxEntryPoint.dbstrForm, belocation);
                                            
                                        }
                                    }
                                    else if (ls2[i1].oldval > ded12)
                                    {
                                        double belocation;
                                        belocation = dElevation11 + (ded12 - dStation1) * dIn + (ls2[i1].oldval - ded12) * dOut1;

                                        sdd = string.Format(acrxEntryPoint.dbstrForm, belocation);
                                    }
                                    else
                                    {
                                        double belocation;
                                        belocation = dElevation11 + (ded12 - dStation1) * dIn;

                                        sdd = string.Format(acrxEntryPoint.dbstrForm, belocation);
                                    }
                                    mtext.Contents = sdd;
                                    mtext.Rotation = Math.PI / 2;
                                    mtext.Location = sss;
                                    mtext.Attachment = AttachmentPoint.MiddleCenter;
                                    lin2.Layer = layername;
                                    lin3.Layer = layername;
                                    lin2.ColorIndex = colornumber2;
                                    lin3.ColorIndex = colornumber2;
                                    mtext.Layer = layername;
                                    wd.Geometry.Draw(lin2);
                                    wd.Geometry.Draw(lin3);
                                    wd.Geometry.Draw(mtext);
                                    lin2.Dispose();
                                    lin3.Dispose();
                                    mtext.Dispose();
                                }
                            }
                        }

                    }
                }
            }
        }
    }
}
