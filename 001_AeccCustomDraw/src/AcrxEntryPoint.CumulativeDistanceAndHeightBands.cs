/*
 * Draws five kinds of annotation band under a Civil 3D profile view: station, existing ground
 * elevation, design elevation, cut height and fill height. Each method follows the same path. It
 * reads the band's height and styles, bounds the view's stations through the alignment's station
 * equations, and places the band origin. It then walks the stations from getAllStation and draws
 * two tick lines and a vertical MText label at each one. getBandStyle writes its text height and
 * format back into the shared fields bandtxtheight and dbstrForm, so a band drawn later on the
 * same AcrxEntryPoint starts from the values the previous band left.
 */
using System;
using System.Collections.Generic;
using Autodesk.AECC.Interop.Land;
using Autodesk.AECC.Interop.UiLand;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;

namespace AeccCustomDraw
{
    public partial class AcrxEntryPoint : DrawableOverrule
    {
        //----計算距離-----
        private static void drawruikakyori(AeccDisplayOrientation viewMode, IAeccProfileView profileView, int nBandIndex, Point3d varOriginBand, string titletxt, bool Is2009, WorldDraw wd, AcrxEntryPoint acrxEntryPoint)
        {
            // Draws the station band, where each station inside the view range is labelled with
            // its own station value. No profile elevation is sampled, so unlike the other four
            // bands it never checks fp or epgp itself.
            IAeccProfileView varPV = profileView;
            IAeccAlignment varAlign = varPV.Parent;
            IAeccStationEquations varAlignSes = varAlign.StationEquations;
            double sv;
            double ev;
            // The value taken from bandx is only a starting value; it is replaced a few lines
            // below by the band style's height.
            double bandXHalf = acrxEntryPoint.bandx / 2.0;
            Point3d orgBand = varOriginBand;


            AeccProfileViewBandSetItem bsi = varPV.BandSet.Item(nBandIndex);
            double bsh = 0.0;
            bsh = bsi.BandStyle.Height;
            // processunits converts the style's band height into drawing units. Despite the name,
            // the result is used as the full band height: ticks reach up to it and labels sit at
            // half of it.
            bandXHalf = acrxEntryPoint.processunits(bsh);

            IAeccDisplayStyle bandStyleLabel = null;
            IAeccDisplayStyle bandStyleGrid = null;
            IAeccDisplayStyle bandStyleCurve = null;
            IAeccBandTitleStyle bandStyleTitle = null;
            IAeccProfile fp = null;
            IAeccProfile epgp = null;
            // getBandCommonStyle fills the display styles and the two profiles attached to this
            // band through ref arguments. Only the curve style's layer and the profiles are read
            // afterwards.
            acrxEntryPoint.getBandCommonStyle(profileView, nBandIndex, ref bandStyleLabel, ref bandStyleGrid, ref bandStyleCurve, ref bandStyleTitle, ref titletxt, ref fp, ref epgp);

            // Every line and label of this band is placed on the layer of the band's curve display
            // style.
            string strLayerName = bandStyleCurve.Layer;

            sv = varPV.StationStart;
            ev = varPV.StationEnd;
            acrxEntryPoint.getBackSta(ev, ref varAlignSes, false);
            acrxEntryPoint.getBackSta1(sv, ref varAlignSes, false);
            // The view's start and end stations are passed through getBackSta1 and getBackSta with
            // the alignment's station equations. The results bound which stations are drawn, and
            // sv also serves as the horizontal zero of the band.
            sv = acrxEntryPoint.getBackSta1(sv, ref varAlignSes);
            ev = acrxEntryPoint.getBackSta(ev, ref varAlignSes);

            // With Is2009, the band's left edge is moved to the X at which the view shows station
            // sv. Otherwise DrawObiFrame draws the band frame and can move orgBand through its ref
            // argument.
            if (Is2009)
            {

                double x;
                double y;
                object it;
                // The elevation of 0.0 does not matter here because only x is kept; the Y and Z of
                // the given origin stay unchanged.
                profileView.FindXYAtStationAndElevation(sv, 0.0, out x, out y, out it);
                orgBand = new Point3d(x, orgBand.Y, orgBand.Z);

            }
            else
            {
                acrxEntryPoint.DrawObiFrame(profileView, nBandIndex, ref orgBand, wd, 7);
            }

            // 256 is the AutoCAD ByLayer color index, and it stays in effect unless getBandStyle
            // finds a color for this band.
            int col = 256;
            double txth = acrxEntryPoint.bandtxtheight;
            string txtf = acrxEntryPoint.dbstrForm;
            // getBandStyle may override the color, text height and format. The results are stored
            // back on the instance, so they become the defaults for every band drawn after this
            // one.
            acrxEntryPoint.getBandStyle(profileView, "profiledata", acrxEntryPoint.bandName, ref col, ref txth, ref txtf);
            acrxEntryPoint.bandtxtheight = txth;
            acrxEntryPoint.dbstrForm = txtf;

            //-----キーの位置--------

            List<double> lsPoint = new List<double>();
            List<double> lsPointHL = new List<double>();
            List<STAPRO> lsSTAPRO = new List<STAPRO>();
            // getAllStation collects the stations to mark into lsSTAPRO; this method reads only
            // each item's oldval.
            acrxEntryPoint.getAllStation(profileView, fp, epgp, ref lsPoint, ref lsPointHL, ref lsSTAPRO);



            for (int i = 0; i < lsSTAPRO.Count; i++)
            {

                double sta = lsSTAPRO[i].oldval;
                // Stations outside the closed range from sv to ev are skipped, and both ends are
                // included.
                if (sta >= sv && sta <= ev)
                {


                    // dbstrForm is a composite format string applied to the station value itself.
                    string text = string.Format(acrxEntryPoint.dbstrForm, sta);

                    // X is the station's offset from sv added to the band origin, at one drawing
                    // unit per station unit. For example, with sv = 100, sta = 140 and orgBand.X =
                    // 500, the ticks and label sit at X = 540. The line from ed to ec is a tick of
                    // length bandtxtjiku hanging down from the top edge.
                    Point3d ed = new Point3d(sta - sv + orgBand.X, bandXHalf + orgBand.Y, 0.0);
                    Point3d ec = new Point3d(sta - sv + orgBand.X, bandXHalf - acrxEntryPoint.bandtxtjiku + orgBand.Y, 0.0);

                    // The line from sc to sd is the matching tick rising bandtxtjiku from the
                    // bottom edge, which leaves the middle of the band free for the label.
                    Point3d sc = new Point3d(sta - sv + orgBand.X, 0.0 + orgBand.Y, 0.0);
                    Point3d sd = new Point3d(sta - sv + orgBand.X, acrxEntryPoint.bandtxtjiku + orgBand.Y, 0.0);

                    Line l1 = new Line(ed, ec);
                    Line l2 = new Line(sc, sd);

                    //----文字------

                    Point3d pt = new Point3d(sta - sv + orgBand.X, bandXHalf / 2.0 + orgBand.Y, 0.0);
                    // The label is turned a quarter turn so it reads upward along the station
                    // line, and it is centred at the band's mid-height.
                    MText mtxt = new MText();
                    mtxt.ColorIndex = (int)col;
                    mtxt.Contents = text;
                    mtxt.Location = pt;
                    mtxt.Rotation = Math.PI / 2.0;
                    // The text height comes from the shared field that getBandStyle just updated.
                    mtxt.TextHeight = acrxEntryPoint.bandtxtheight;
                    mtxt.Attachment = AttachmentPoint.MiddleCenter;

                    l1.Layer = strLayerName;
                    l2.Layer = strLayerName;
                    l1.ColorIndex = col;
                    l2.ColorIndex = col;
                    mtxt.Layer = strLayerName;

                    // The entities are only handed to the WorldDraw geometry; nothing here appends
                    // them to a database.
                    wd.Geometry.Draw(l1);
                    wd.Geometry.Draw(l2);
                    wd.Geometry.Draw(mtxt);
                }
            }

        }




        //-------高　地盤高-------
        private static void drawjibantaka(AeccDisplayOrientation viewMode, IAeccProfileView profileView, int nBandIndex, Point3d varOriginBand, string titletxt, bool Is2009, WorldDraw wd, AcrxEntryPoint acrxEntryPoint)
        {



            // Draws the existing ground band. Each station in the view range gets ticks, and where
            // the existing ground profile covers that station it also gets the profile's elevation
            // as its label.
            IAeccProfileView varPV = profileView;
            IAeccAlignment varAlign = varPV.Parent;
            IAeccStationEquations varAlignSes = varAlign.StationEquations;
            double sv;
            double ev;
            double bandXHalf = acrxEntryPoint.bandx / 2.0;
            Point3d orgBand = varOriginBand;


            AeccProfileViewBandSetItem bsi = varPV.BandSet.Item(nBandIndex);
            double bsh = 0.0;
            bsh = bsi.BandStyle.Height;
            bandXHalf = acrxEntryPoint.processunits(bsh);

            IAeccDisplayStyle bandStyleLabel = null;
            IAeccDisplayStyle bandStyleGrid = null;
            IAeccDisplayStyle bandStyleCurve = null;
            IAeccBandTitleStyle bandStyleTitle = null;
            IAeccProfile fp = null;
            IAeccProfile epgp = null;
            acrxEntryPoint.getBandCommonStyle(profileView, nBandIndex, ref bandStyleLabel, ref bandStyleGrid, ref bandStyleCurve, ref bandStyleTitle, ref titletxt, ref fp, ref epgp);

            string strLayerName = bandStyleCurve.Layer;

            sv = varPV.StationStart;
            ev = varPV.StationEnd;
            acrxEntryPoint.getBackSta(ev, ref varAlignSes, false);
            acrxEntryPoint.getBackSta1(sv, ref varAlignSes, false);
            sv = acrxEntryPoint.getBackSta1(sv, ref varAlignSes);
            ev = acrxEntryPoint.getBackSta(ev, ref varAlignSes);

            if (Is2009)
            {
                // Unlike the other bands, this one updates the profile view before asking it for
                // the X of station sv.
                profileView.Update();

                double x;
                double y;
                object it;
                profileView.FindXYAtStationAndElevation(sv, 0.0, out x, out y, out it);
                orgBand = new Point3d(x, orgBand.Y, orgBand.Z);

            }
            else
            {
                acrxEntryPoint.DrawObiFrame(profileView, nBandIndex, ref orgBand, wd, 7);
            }

            int col = 256;
            double txth = acrxEntryPoint.bandtxtheight;
            string txtf = acrxEntryPoint.dbstrForm;
            acrxEntryPoint.getBandStyle(profileView, "profiledata", acrxEntryPoint.bandName, ref col, ref txth, ref txtf);
            acrxEntryPoint.bandtxtheight = txth;
            acrxEntryPoint.dbstrForm = txtf;

            //-----地盤高--------

            AeccProfiles profiles = varAlign.Profiles;
            // If either profile is missing, only the frame is drawn and no station gets ticks.
            if (fp != null && epgp != null)
            {

                AeccProfileType fptype = fp.Type;
                AeccProfileType epgptype = epgp.Type;
                IAeccProfile epgProfile;
                // epgp is checked first, so if both profiles are existing ground, epgp is the one
                // sampled. If neither is existing ground, the method returns after the frame.
                if (epgptype == AeccProfileType.aeccExistingGround)
                {
                    epgProfile = epgp;
                }
                else if (fptype == AeccProfileType.aeccExistingGround)
                {
                    epgProfile = fp;
                }
                else
                {
                    return;
                }

                List<double> lsPoint = new List<double>();
                List<double> lsPointHL = new List<double>();
                List<STAPRO> lsSTAPRO = new List<STAPRO>();
                // getAllStation receives both profiles, with the same arguments as in the other
                // bands.
                acrxEntryPoint.getAllStation(profileView, fp, epgp, ref lsPoint, ref lsPointHL, ref lsSTAPRO);

                double startSta1 = 0.0;
                double endSta1 = 0.0;

                // The sampled profile's own station range, which can be shorter than the view's,
                // limits where labels appear.
                startSta1 = epgProfile.StartingStation;
                endSta1 = epgProfile.EndingStation;


                for (int i = 0; i < lsSTAPRO.Count; i++)
                {

                    double sta = lsSTAPRO[i].oldval;
                    if (sta >= sv && sta <= ev)
                    {

                        string text;

                        Point3d ed = new Point3d(sta - sv + orgBand.X, bandXHalf + orgBand.Y, 0.0);
                        Point3d ec = new Point3d(sta - sv + orgBand.X, bandXHalf - acrxEntryPoint.bandtxtjiku + orgBand.Y, 0.0);

                        Point3d sc = new Point3d(sta - sv + orgBand.X, 0.0 + orgBand.Y, 0.0);
                        Point3d sd = new Point3d(sta - sv + orgBand.X, acrxEntryPoint.bandtxtjiku + orgBand.Y, 0.0);

                        Line l1 = new Line(ed, ec);
                        Line l2 = new Line(sc, sd);

                        //----文字------

                        Point3d pt = new Point3d(sta - sv + orgBand.X, bandXHalf / 2.0 + orgBand.Y, 0.0);

                        // && binds tighter than ||, so a station is labelled if it lies inside the
                        // profile range or within 0.00001 of the profile's end station. For
                        // example, with endSta1 = 250.0, a station at 250.000004 still gets the
                        // end elevation as its label.
                        if (sta >= startSta1 && sta <= endSta1 || Math.Abs(sta - endSta1) <= 0.00001)
                        {
                            MText mtxt = new MText();
                            double ev1 = 0.0;
                            // ElevationAt samples the ground profile at this station, and the
                            // value is formatted with dbstrForm.
                            ev1 = epgProfile.ElevationAt(sta);
                            text = string.Format(acrxEntryPoint.dbstrForm, ev1);
                            mtxt.ColorIndex = col;
                            mtxt.Contents = text;
                            mtxt.Location = pt;
                            mtxt.Rotation = Math.PI / 2.0;
                            mtxt.TextHeight = acrxEntryPoint.bandtxtheight;
                            mtxt.Attachment = AttachmentPoint.MiddleCenter;

                            mtxt.Layer = strLayerName;
                            wd.Geometry.Draw(mtxt);
                        }

                        // Ticks are drawn at every station in range, whether or not a label was
                        // drawn there.
                        l1.Layer = strLayerName;
                        l2.Layer = strLayerName;
                        l1.ColorIndex = col;
                        l2.ColorIndex = col;

                        wd.Geometry.Draw(l1);
                        wd.Geometry.Draw(l2);

                    }
                }
            }



        }
        //-----計画高---------
        private static void drawkeikaku(AeccDisplayOrientation viewMode, IAeccProfileView profileView, int nBandIndex, Point3d varOriginBand, string titletxt, bool Is2009, WorldDraw wd, AcrxEntryPoint acrxEntryPoint)
        {
            // Draws the design elevation band. Each station covered by the finished ground profile
            // is labelled with that profile's elevation at three decimals.
            IAeccProfileView varPV = profileView;
            IAeccAlignment varAlign = varPV.Parent;
            IAeccStationEquations varAlignSes = varAlign.StationEquations;
            double sv;
            double ev;
            double bandXHalf = acrxEntryPoint.bandx / 2.0;
            Point3d orgBand = varOriginBand;


            AeccProfileViewBandSetItem bsi = varPV.BandSet.Item(nBandIndex);
            double bsh = 0.0;
            bsh = bsi.BandStyle.Height;
            bandXHalf = acrxEntryPoint.processunits(bsh);


            IAeccDisplayStyle bandStyleLabel = null;
            IAeccDisplayStyle bandStyleGrid = null;
            IAeccDisplayStyle bandStyleCurve = null;
            IAeccBandTitleStyle bandStyleTitle = null;
            IAeccProfile fp = null;
            IAeccProfile epgp = null;
            acrxEntryPoint.getBandCommonStyle(profileView, nBandIndex, ref bandStyleLabel, ref bandStyleGrid, ref bandStyleCurve, ref bandStyleTitle, ref titletxt, ref fp, ref epgp);

            string strLayerName = bandStyleCurve.Layer;

            sv = varPV.StationStart;
            ev = varPV.StationEnd;
            acrxEntryPoint.getBackSta(ev, ref varAlignSes, false);
            acrxEntryPoint.getBackSta1(sv, ref varAlignSes, false);
            sv = acrxEntryPoint.getBackSta1(sv, ref varAlignSes);
            ev = acrxEntryPoint.getBackSta(ev, ref varAlignSes);

            if (Is2009)
            {

                double x;
                double y;
                object it;
                profileView.FindXYAtStationAndElevation(sv, 0.0, out x, out y, out it);
                orgBand = new Point3d(x, orgBand.Y, orgBand.Z);

            }
            else
            {
              acrxEntryPoint.DrawObiFrame(profileView, nBandIndex, ref orgBand, wd, 7);

            }

            // Returning here, after the frame but before getBandStyle, leaves bandtxtheight and
            // dbstrForm as they were.
            if (fp == null || epgp == null)
            {
                return;
            }


            int col = 256;
            double txth = acrxEntryPoint.bandtxtheight;
            string txtf = acrxEntryPoint.dbstrForm;
            acrxEntryPoint.getBandStyle(profileView, "profiledata", acrxEntryPoint.bandName, ref col, ref txth, ref txtf);
            acrxEntryPoint.bandtxtheight = txth;
            acrxEntryPoint.dbstrForm = txtf;

            //-----計画高--------

            AeccProfiles profiles = varAlign.Profiles;

            AeccProfileType fptype = fp.Type;
            AeccProfileType epgptype = epgp.Type;
            IAeccProfile ffgProfile;
            // fp is checked first. If neither profile is finished ground, nothing beyond the frame
            // is drawn.
            if (fptype == AeccProfileType.aeccFinishedGround)
            {
                ffgProfile = fp;
            }
            else if (epgptype == AeccProfileType.aeccFinishedGround)
            {
                ffgProfile = epgp;
            }
            else
            {
                return;
            }

            List<double> lsPoint = new List<double>();
            List<double> lsPointHL = new List<double>();
            List<STAPRO> lsSTAPRO = new List<STAPRO>();
            acrxEntryPoint.getAllStation(profileView, fp, epgp, ref lsPoint, ref lsPointHL, ref lsSTAPRO);

            double startSta1 = 0.0;
            double endSta1 = 0.0;

            // Labels are limited to the design profile's own station range.
            startSta1 = ffgProfile.StartingStation;
            endSta1 = ffgProfile.EndingStation;


            for (int i = 0; i < lsSTAPRO.Count; i++)
            {

                double sta = lsSTAPRO[i].oldval;
                if (sta >= sv && sta <= ev)
                {

                    string text;

                    Point3d ed = new Point3d(sta - sv + orgBand.X, bandXHalf + orgBand.Y, 0.0);
                    Point3d ec = new Point3d(sta - sv + orgBand.X, bandXHalf - acrxEntryPoint.bandtxtjiku + orgBand.Y, 0.0);

                    Point3d sc = new Point3d(sta - sv + orgBand.X, 0.0 + orgBand.Y, 0.0);
                    Point3d sd = new Point3d(sta - sv + orgBand.X, acrxEntryPoint.bandtxtjiku + orgBand.Y, 0.0);

                    Line l1 = new Line(ed, ec);
                    Line l2 = new Line(sc, sd);

                    //----文字------

                    Point3d pt = new Point3d(sta - sv + orgBand.X, bandXHalf / 2.0 + orgBand.Y, 0.0);

                    // Unlike the existing ground band, there is no end tolerance here. A station
                    // just past endSta1 by rounding gets ticks but no label.
                    if (sta >= startSta1 && sta <= endSta1)
                    {
                        MText mtxt = new MText();
                        double ev1 = 0.0;
                        ev1 = ffgProfile.ElevationAt(sta);
                        // "F3" always gives three decimals, whatever dbstrForm holds; for example,
                        // 12.3456 becomes 12.346. The decimal separator follows the current
                        // culture.
                        text = ev1.ToString("F3");
                        mtxt.ColorIndex = col;
                        mtxt.Contents = text;
                        mtxt.Location = pt;
                        mtxt.Rotation = Math.PI / 2.0;
                        mtxt.TextHeight = acrxEntryPoint.bandtxtheight;
                        mtxt.Attachment = AttachmentPoint.MiddleCenter;


                        mtxt.Layer = strLayerName;
                        wd.Geometry.Draw(mtxt);
                    }

                    // Ticks are drawn for every station in range, including those past the design
                    // profile's ends.
                    l1.Layer = strLayerName;
                    l2.Layer = strLayerName;
                    l1.ColorIndex = col;
                    l2.ColorIndex = col;

                    wd.Geometry.Draw(l1);
                    wd.Geometry.Draw(l2);

                }
            }



        }
        //-------切土高---------
        private static void drawkiridotaka(AeccDisplayOrientation viewMode, IAeccProfileView profileView, int nBandIndex, Point3d varOriginBand, string titletxt, bool Is2009, WorldDraw wd, AcrxEntryPoint acrxEntryPoint)
        {
            // Draws the cut height band: at each station it shows ground elevation minus design
            // elevation, but only where the ground is above the design.
            IAeccProfileView varPV = profileView;
            IAeccAlignment varAlign = varPV.Parent;
            IAeccStationEquations varAlignSes = varAlign.StationEquations;
            double sv;
            double ev;
            double bandXHalf = acrxEntryPoint.bandx / 2.0;
            Point3d orgBand = varOriginBand;


            AeccProfileViewBandSetItem bsi = varPV.BandSet.Item(nBandIndex);
            double bsh = 0.0;
            bsh = bsi.BandStyle.Height;
            bandXHalf = acrxEntryPoint.processunits(bsh);

            IAeccDisplayStyle bandStyleLabel = null;
            IAeccDisplayStyle bandStyleGrid = null;
            IAeccDisplayStyle bandStyleCurve = null;
            IAeccBandTitleStyle bandStyleTitle = null;
            IAeccProfile fp = null;
            IAeccProfile epgp = null;
            acrxEntryPoint.getBandCommonStyle(profileView, nBandIndex, ref bandStyleLabel, ref bandStyleGrid, ref bandStyleCurve, ref bandStyleTitle, ref titletxt, ref fp, ref epgp);

            string strLayerName = bandStyleCurve.Layer;

            sv = varPV.StationStart;
            ev = varPV.StationEnd;
            acrxEntryPoint.getBackSta(ev, ref varAlignSes, false);
            acrxEntryPoint.getBackSta1(sv, ref varAlignSes, false);
            sv = acrxEntryPoint.getBackSta1(sv, ref varAlignSes);
            ev = acrxEntryPoint.getBackSta(ev, ref varAlignSes);

            if (Is2009)
            {

                double x;
                double y;
                object it;
                profileView.FindXYAtStationAndElevation(sv, 0.0, out x, out y, out it);
                orgBand = new Point3d(x, orgBand.Y, orgBand.Z);

            }
            else
            {
                acrxEntryPoint.DrawObiFrame(profileView, nBandIndex, ref orgBand, wd, 7);
            }

            // Both profiles are needed here because the label is the difference between two
            // elevations.
            if (fp == null || epgp == null)
            {
                return;
            }

            int col = 256;
            double txth = acrxEntryPoint.bandtxtheight;
            string txtf = acrxEntryPoint.dbstrForm;
            acrxEntryPoint.getBandStyle(profileView, "profiledata", acrxEntryPoint.bandName, ref col, ref txth, ref txtf);
            acrxEntryPoint.bandtxtheight = txth;
            acrxEntryPoint.dbstrForm = txtf;

            AeccProfiles profiles = varAlign.Profiles;

            AeccProfileType fptype = fp.Type;
            AeccProfileType epgptype = epgp.Type;
            IAeccProfile ffgProfile;
            IAeccProfile epgProfile;

            // A finished and existing ground pair is recognised in either order. For any other
            // combination of types, fp is treated as the design and epgp as the ground, so two
            // profiles of the same type still produce labels.
            if (fptype == AeccProfileType.aeccFinishedGround && epgptype == AeccProfileType.aeccExistingGround)
            {
                ffgProfile = fp;
                epgProfile = epgp;
            }
            else if (epgptype == AeccProfileType.aeccFinishedGround && fptype == AeccProfileType.aeccExistingGround)
            {
                ffgProfile = epgp;
                epgProfile = fp;
            }
            else
            {

                ffgProfile = fp;
                epgProfile = epgp;
            }

            List<double> lsPoint = new List<double>();
            List<double> lsPointHL = new List<double>();
            List<STAPRO> lsSTAPRO = new List<STAPRO>();
            acrxEntryPoint.getAllStation(profileView, fp, epgp, ref lsPoint, ref lsPointHL, ref lsSTAPRO);
            double startSta1 = 0.0;
            double endSta1 = 0.0;
            double startSta2 = 0.0;
            double endSta2 = 0.0;

            // Both station ranges are kept because a difference can only be computed where both
            // profiles are defined.
            startSta1 = ffgProfile.StartingStation;
            endSta1 = ffgProfile.EndingStation;
            startSta2 = epgProfile.StartingStation;
            endSta2 = epgProfile.EndingStation;


            for (int i = 0; i < lsSTAPRO.Count; i++)
            {

                double sta = lsSTAPRO[i].oldval;
                if (sta >= sv && sta <= ev)
                {
                    string text;

                    Point3d ed = new Point3d(sta - sv + orgBand.X, bandXHalf + orgBand.Y, 0.0);
                    Point3d ec = new Point3d(sta - sv + orgBand.X, bandXHalf - acrxEntryPoint.bandtxtjiku + orgBand.Y, 0.0);

                    Point3d sc = new Point3d(sta - sv + orgBand.X, 0.0 + orgBand.Y, 0.0);
                    Point3d sd = new Point3d(sta - sv + orgBand.X, acrxEntryPoint.bandtxtjiku + orgBand.Y, 0.0);

                    Line l1 = new Line(ed, ec);
                    Line l2 = new Line(sc, sd);

                    //----文字------

                    Point3d pt = new Point3d(sta - sv + orgBand.X, bandXHalf / 2.0 + orgBand.Y, 0.0);

                    // A label needs the station inside both ranges at once. For example, with the
                    // design over 0 to 300 and the ground over 50 to 400, a station at 40 gets
                    // ticks only.
                    if (sta >= startSta1 && sta <= endSta1 && sta >= startSta2 && sta <= endSta2)
                    {
                        double ev1 = 0.0;
                        double ev2 = 0.0;
                        // ev1 is sampled from the ground profile and ev2 from the design profile.
                        // For example, a ground of 15.20 and a design of 12.00 give 3.20, which is
                        // then formatted with dbstrForm.
                        ev1 = epgProfile.ElevationAt(sta);
                        ev2 = ffgProfile.ElevationAt(sta);

                        // Only positive differences are labelled: ground above design.
                        if (ev1 - ev2 > 0)
                        {
                            MText mtxt = new MText();
                            text = string.Format(acrxEntryPoint.dbstrForm, ev1 - ev2);
                            mtxt.ColorIndex = col;
                            mtxt.Contents = text;
                            mtxt.Location = pt;
                            mtxt.Rotation = Math.PI / 2.0;
                            mtxt.TextHeight = acrxEntryPoint.bandtxtheight;
                            mtxt.Attachment = AttachmentPoint.MiddleCenter;

                            mtxt.Layer = strLayerName;
                            wd.Geometry.Draw(mtxt);
                        }
                    }

                    // Ticks are drawn at every station in the view range, including stations where
                    // the ground is at or below the design.
                    l1.Layer = strLayerName;
                    l2.Layer = strLayerName;
                    l1.ColorIndex = col;
                    l2.ColorIndex = col;

                    wd.Geometry.Draw(l1);
                    wd.Geometry.Draw(l2);

                }
            }



        }

        //-----盛分高---------
        private static void drawmoridotaka(AeccDisplayOrientation viewMode, IAeccProfileView profileView, int nBandIndex, Point3d varOriginBand, string titletxt, bool Is2009, WorldDraw wd, AcrxEntryPoint acrxEntryPoint)
        {

            // Draws the fill height band, the mirror of the cut band. It uses the same profile
            // pairing and range checks, but labels design minus ground where the design lies above
            // the ground.
            IAeccProfileView varPV = profileView;
            IAeccAlignment varAlign = varPV.Parent;
            IAeccStationEquations varAlignSes = varAlign.StationEquations;
            double sv;
            double ev;
            double bandXHalf = acrxEntryPoint.bandx / 2.0;
            Point3d orgBand = varOriginBand;


            AeccProfileViewBandSetItem bsi = varPV.BandSet.Item(nBandIndex);
            double bsh = 0.0;
            bsh = bsi.BandStyle.Height;
            bandXHalf = acrxEntryPoint.processunits(bsh);


            IAeccDisplayStyle bandStyleLabel = null;
            IAeccDisplayStyle bandStyleGrid = null;
            IAeccDisplayStyle bandStyleCurve = null;
            IAeccBandTitleStyle bandStyleTitle = null;
            IAeccProfile fp = null;
            IAeccProfile epgp = null;
            acrxEntryPoint.getBandCommonStyle(profileView, nBandIndex, ref bandStyleLabel, ref bandStyleGrid, ref bandStyleCurve, ref bandStyleTitle, ref titletxt, ref fp, ref epgp);

            string strLayerName = bandStyleCurve.Layer;

            sv = varPV.StationStart;
            ev = varPV.StationEnd;
            acrxEntryPoint.getBackSta(ev, ref varAlignSes, false);
            acrxEntryPoint.getBackSta1(sv, ref varAlignSes, false);
            sv = acrxEntryPoint.getBackSta1(sv, ref varAlignSes);
            ev = acrxEntryPoint.getBackSta(ev, ref varAlignSes);

            if (Is2009)
            {

                double x;
                double y;
                object it;
                profileView.FindXYAtStationAndElevation(sv, 0.0, out x, out y, out it);
                orgBand = new Point3d(x, orgBand.Y, orgBand.Z);

            }
            else
            {
                acrxEntryPoint.DrawObiFrame(profileView, nBandIndex, ref orgBand, wd, 7);
            }

            // As in the cut band, both profiles must exist before the styles are read and applied.
            if (fp == null || epgp == null)
            {
                return;
            }

            int col = 256;
            double txth = acrxEntryPoint.bandtxtheight;
            string txtf = acrxEntryPoint.dbstrForm;
            acrxEntryPoint.getBandStyle(profileView, "profiledata", acrxEntryPoint.bandName, ref col, ref txth, ref txtf);
            acrxEntryPoint.bandtxtheight = txth;
            acrxEntryPoint.dbstrForm = txtf;

            AeccProfiles profiles = varAlign.Profiles;

            AeccProfileType fptype = fp.Type;
            AeccProfileType epgptype = epgp.Type;
            IAeccProfile ffgProfile;
            IAeccProfile epgProfile;

            // The pairing is the same as in the cut band: the types are matched in either order,
            // and otherwise fp is taken as the design and epgp as the ground.
            if (fptype == AeccProfileType.aeccFinishedGround && epgptype == AeccProfileType.aeccExistingGround)
            {
                ffgProfile = fp;
                epgProfile = epgp;
            }
            else if (epgptype == AeccProfileType.aeccFinishedGround && fptype == AeccProfileType.aeccExistingGround)
            {
                ffgProfile = epgp;
                epgProfile = fp;
            }
            else
            {

                ffgProfile = fp;
                epgProfile = epgp;
            }

            List<double> lsPoint = new List<double>();
            List<double> lsPointHL = new List<double>();
            List<STAPRO> lsSTAPRO = new List<STAPRO>();
            acrxEntryPoint.getAllStation(profileView, fp, epgp, ref lsPoint, ref lsPointHL, ref lsSTAPRO);
            double startSta1 = 0.0;
            double endSta1 = 0.0;
            double startSta2 = 0.0;
            double endSta2 = 0.0;

            startSta1 = ffgProfile.StartingStation;
            endSta1 = ffgProfile.EndingStation;
            startSta2 = epgProfile.StartingStation;
            endSta2 = epgProfile.EndingStation;


            for (int i = 0; i < lsSTAPRO.Count; i++)
            {

                double sta = lsSTAPRO[i].oldval;
                if (sta >= sv && sta <= ev)
                {
                    string text;

                    Point3d ed = new Point3d(sta - sv + orgBand.X, bandXHalf + orgBand.Y, 0.0);
                    Point3d ec = new Point3d(sta - sv + orgBand.X, bandXHalf - acrxEntryPoint.bandtxtjiku + orgBand.Y, 0.0);

                    Point3d sc = new Point3d(sta - sv + orgBand.X, 0.0 + orgBand.Y, 0.0);
                    Point3d sd = new Point3d(sta - sv + orgBand.X, acrxEntryPoint.bandtxtjiku + orgBand.Y, 0.0);

                    Line l1 = new Line(ed, ec);
                    Line l2 = new Line(sc, sd);

                    //----文字------

                    Point3d pt = new Point3d(sta - sv + orgBand.X, bandXHalf / 2.0 + orgBand.Y, 0.0);

                    // A station is labelled only where both profiles are defined.
                    if (sta >= startSta1 && sta <= endSta1 && sta >= startSta2 && sta <= endSta2)
                    {
                        double ev1 = 0.0;
                        double ev2 = 0.0;
                        ev1 = epgProfile.ElevationAt(sta);
                        ev2 = ffgProfile.ElevationAt(sta);

                        // Only a strictly positive fill is labelled. For example, a design of
                        // 14.00 over a ground of 12.50 gives 1.50, while a design equal to the
                        // ground labels nothing, and the cut band labels the opposite case.
                        if (ev2 - ev1 > 0)
                        {
                            MText mtxt = new MText();
                            text = string.Format(acrxEntryPoint.dbstrForm, ev2 - ev1);
                            mtxt.ColorIndex = col;
                            mtxt.Contents = text;
                            mtxt.Location = pt;
                            mtxt.Rotation = Math.PI / 2.0;
                            mtxt.TextHeight = acrxEntryPoint.bandtxtheight;
                            mtxt.Attachment = AttachmentPoint.MiddleCenter;

                            mtxt.Layer = strLayerName;
                            wd.Geometry.Draw(mtxt);
                        }
                    }

                    l1.Layer = strLayerName;
                    l2.Layer = strLayerName;
                    l1.ColorIndex = col;
                    l2.ColorIndex = col;

                    // Both ticks are drawn whether or not a fill label was placed at this station.
                    wd.Geometry.Draw(l1);
                    wd.Geometry.Draw(l2);

                }
            }



        }

    }

}
