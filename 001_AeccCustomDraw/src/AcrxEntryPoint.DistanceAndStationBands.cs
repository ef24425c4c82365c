/*
 * Draws two kinds of profile-view data band through a WorldDraw: a distance band, whose labels are
 * the gaps between consecutive stations, and a station band, which labels each station with text
 * from sokudenbandview. Both routines follow the same path. They take the band height from the
 * band style and the drawing layer from the common text style. They clip to the view's station
 * range using the station-equation helpers and place the band origin. They read line colour, text
 * height and number format through getBandStyle, then draw a top tick, a bottom tick and a
 * vertical label at each station from getAllStation. Text height and format are written back onto
 * the shared acrxEntryPoint instance before drawing, so those values outlive the call.
 */
using Autodesk.AECC.Interop.Land;
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Geometry;

namespace AeccCustomDraw
{
    public partial class AcrxEntryPoint : DrawableOverrule
    {
        //単距離バンド
        private static void drawtankyori(AeccDisplayOrientation viewMode,
            IAeccProfileView profileView,
            int nBandIndex,
            Point3d varOriginBand,
            string titletxt,
            bool Is2009,
            WorldDraw wd,
            AcrxEntryPoint acrxEntryPoint)
        {
            IAeccProfileView avbProfileView = profileView;
            IAeccStationEquations ase =avbProfileView.Parent.StationEquations;
            double profileStart, profileEnd;
            double bandx;

            bandx = acrxEntryPoint.bandx / 2.0;

            AeccProfileViewBandSetItem bsi = avbProfileView.BandSet.Item(nBandIndex);

            double dtmp = 0;
            dtmp = bsi.BandStyle.Height;
            // The band style height, converted by processunits, becomes the band's top edge as an
            // offset above the origin Y. Top ticks hang from it and labels sit at half of it.
            bandx = acrxEntryPoint.processunits(dtmp);

            //オブジェクト間標準テキストスタイル対応
            IAeccDisplayStyle dsLines = null;
            IAeccDisplayStyle dsSpace = null;
            IAeccDisplayStyle dsText = null;
            IAeccBandTitleStyle TitleFont = null;
            IAeccProfile DesignProfile = null;
            IAeccProfile ExistingProfile = null;

            // All styles arrive through ref parameters. Lines, ticks and text are all put on
            // dsText.Layer, so this call must leave dsText set.
            acrxEntryPoint.getBandCommonStyle(profileView, nBandIndex, ref dsLines, ref dsSpace, ref dsText, ref TitleFont, ref titletxt, ref DesignProfile, ref ExistingProfile);

            string fonttitle = string.Empty;

            string ltype = dsText.Layer;

            profileStart = avbProfileView.StationStart;
            profileEnd = avbProfileView.StationEnd;
            acrxEntryPoint.getBackSta(profileEnd, ref ase, false);
            acrxEntryPoint.getBackSta1(profileStart, ref ase, false);
            // These returned values become the clipping bounds, and the start value is also
            // subtracted from each station to get its X offset.
            profileStart = acrxEntryPoint.getBackSta1(profileStart, ref ase);
            profileEnd = acrxEntryPoint.getBackSta(profileEnd, ref ase);
            //偽距離対応

            Point3d varOriginBandp = varOriginBand;
            // In the Is2009 case, the origin X is where profileStart at elevation 0 falls in the
            // view, while the band's own Y and Z are kept. Otherwise DrawObiFrame draws the band
            // frame and can move the origin through its ref parameter.
            if (Is2009 == true)
            {
                double getx = 0, gety = 0;
                object obj = new object();
                profileView.FindXYAtStationAndElevation(profileStart, 0.0, out getx, out gety, out obj);
                varOriginBandp = new Point3d(getx, varOriginBand.Y, varOriginBand.Z);              
            }
            else
            {
                acrxEntryPoint.DrawObiFrame(profileView, nBandIndex, ref varOriginBandp, wd, 7);
                acrxEntryPoint.DrawObiFrame(profileView, nBandIndex, ref varOriginBandp, wd, 7);//ハッチングが足りなかったので増やした
            }
            //背景

            int linecolor = 256;
            double txtheight= acrxEntryPoint.bandtxtheight;
            string _dbstrForm = acrxEntryPoint.dbstrForm;
            // The instance's current text height and format are passed in as defaults. Whatever
            // getBandStyle returns is stored back on the instance before the loop, because the
            // loop reads bandtxtheight and dbstrForm from the instance rather than from these
            // locals.
            acrxEntryPoint.getBandStyle(profileView, "profiledata", acrxEntryPoint.bandName,  ref linecolor, ref txtheight, ref _dbstrForm);
            acrxEntryPoint.bandtxtheight = txtheight;
            acrxEntryPoint.dbstrForm = _dbstrForm;

            List<double> viewSta = new List<double>();
            List<double> Sta = new List<double>();
            List<STAPRO> pros = new List<STAPRO>();
            // Only pros is used below. viewSta and Sta are filled but not read here.
            acrxEntryPoint.getAllStation(profileView, DesignProfile, ExistingProfile, ref viewSta, ref Sta, ref pros);

            if (pros.Count > 0)
            {
                // Each label is the difference from the previous list entry, so the entries are
                // ordered by StaCmp first. Otherwise the gaps would be between whatever order
                // getAllStation returned.
                Comparison<STAPRO> comp = new Comparison<STAPRO>(StaCmp);
                pros.Sort(comp);
            }
            double backsta = 0.0;

            for (int i = 0; i < pros.Count; i++)
            {
                // oldval serves both as the value whose gaps are labelled and as the horizontal
                // position of the ticks.
                double sta = pros[i].oldval;
                string backstxt = string.Empty;

                // The first station has nothing before it, so its label is the format applied to
                // 0.0, and it is never drawn. backsta starts from it.
                if (i == 0)
                {
                    backstxt = string.Format(acrxEntryPoint.dbstrForm, (0.0));
                    backsta = sta;
                }
                else
                {
                    double workbacksta = sta - backsta;
                    // Gaps of 0.0001 or less keep an empty label, but the ticks are still drawn.
                    // For example, stations 20, 40, 40 and 55 give the labels 20, empty and 15,
                    // each formatted with dbstrForm.
                    if (Math.Abs(sta - backsta) > 0.0001)
                    {
                        backstxt = string.Format(acrxEntryPoint.dbstrForm,(workbacksta));

                    }
                    //範囲+
                    if(sta >= profileStart && sta <= profileEnd) {
                        // X is the station offset from the clipped start plus the origin X, with
                        // no horizontal scale. For example, profileStart 100, sta 120 and origin X
                        // 500 give X 620.
                        Point3d l1 = new Point3d(sta - profileStart+ varOriginBandp.X,
                            bandx+ varOriginBandp.Y, 0);
                        // l1 to l2 is a tick hanging bandtxtjiku down from the top edge. l3 to l4
                        // below is a tick of the same length rising from the band's bottom edge.
                        Point3d l2 = new Point3d(sta - profileStart+ varOriginBandp.X,
                            bandx - acrxEntryPoint.bandtxtjiku + varOriginBandp.Y, 0);

                        Point3d l3 = new Point3d(sta - profileStart+ varOriginBandp.X,
                            0 + varOriginBandp.Y, 0);
                        Point3d l4 = new Point3d(sta - profileStart+ varOriginBandp.X,
                            acrxEntryPoint.bandtxtjiku+ varOriginBandp.Y, 0);
                        Line line1 = new Line(l1, l2);
                        Line line2 = new Line(l3, l4);
                        line1.ColorIndex = linecolor;
                        line2.ColorIndex = linecolor;

                        // The label sits at mid-height with a middle-centre attachment and a
                        // quarter-turn rotation. It reads vertically, centred between the two
                        // ticks.
                        Point3d txt = new Point3d(sta - profileStart+ varOriginBandp.X,
                            bandx / 2.0 + varOriginBandp.Y, 0);
                        MText mtext = new MText();
                        mtext.ColorIndex = linecolor;
                        mtext.Contents = backstxt;
                        mtext.Location = txt;
                        mtext.Rotation = Math.PI / 2.0;
                        mtext.TextHeight = acrxEntryPoint.bandtxtheight;

                        mtext.Attachment = AttachmentPoint.MiddleCenter;


                        line1.Layer = ltype;
                        line2.Layer = ltype;
                        mtext.Layer = ltype;
                        // The entities are built in memory only and handed to the WorldDraw
                        // geometry for display. They are not added to the drawing database.
                        wd.Geometry.Draw(line1);
                        wd.Geometry.Draw(line2);
                        wd.Geometry.Draw(mtext);
                    }
                    //範囲-
                    backsta = sta;
                }
            }

        }//end drawtankyori




        //測点バンド
        private static void drawsokuten(AeccDisplayOrientation viewMode,
            IAeccProfileView profileView,
            int nBandIndex,
            Point3d varOriginBand,
            string titletxt,
            bool Is2009,
            WorldDraw wd,
            AcrxEntryPoint acrxEntryPoint)
        {
            IAeccProfileView avbProfileView = profileView;
            IAeccStationEquations ase =avbProfileView.Parent.StationEquations;
            double profileStart, profileEnd;
            double bandx;

            bandx = acrxEntryPoint.bandx / 2.0;

            //偽距離対応
            Point3d varOriginBandp = varOriginBand;

            //オブジェクト間標準テキストスタイル対応
            IAeccDisplayStyle dsLines = null;
            IAeccDisplayStyle dsSpace = null;
            IAeccDisplayStyle dsText = null;
            IAeccBandTitleStyle TitleFont = null;
            IAeccProfile DesignProfile = null;
            IAeccProfile ExistingProfile = null;
            AeccProfileViewBandSetItem bsi = avbProfileView.BandSet.Item(nBandIndex);

            double dtmp = 0;
            dtmp = bsi.BandStyle.Height;
            // As in the distance band, the band style height in drawing units sets the top edge
            // used for the ticks and the label mid-height.
            bandx = acrxEntryPoint.processunits(dtmp);

            acrxEntryPoint.getBandCommonStyle(profileView, nBandIndex, ref dsLines, ref dsSpace, ref dsText, ref TitleFont, ref titletxt, ref DesignProfile, ref ExistingProfile);

            string fonttitle = string.Empty;

            // All of this band's geometry goes on the text style's layer, not on the line style's
            // layer.
            string ltype = dsText.Layer;

            profileStart = avbProfileView.StationStart;
            profileEnd = avbProfileView.StationEnd;
            acrxEntryPoint.getBackSta(profileEnd, ref ase, false);
            acrxEntryPoint.getBackSta1(profileStart, ref ase, false);
            profileStart = acrxEntryPoint.getBackSta1(profileStart, ref ase);
            profileEnd = acrxEntryPoint.getBackSta(profileEnd, ref ase);

            // Origin placement matches the distance band, except that DrawObiFrame runs once here.
            if (Is2009 == true)
            {
                double getx = 0, gety = 0;
                object obj = new object();
                profileView.FindXYAtStationAndElevation(profileStart, 0.0, out getx, out gety, out obj);
                varOriginBandp = new Point3d(getx, varOriginBand.Y, varOriginBand.Z);
            }
            else
            {
                acrxEntryPoint.DrawObiFrame(profileView, nBandIndex, ref varOriginBandp, wd, 7);
            }

            //背景

            int linecolor = 256;
            double txtheight = acrxEntryPoint.bandtxtheight;
            string _dbstrForm = acrxEntryPoint.dbstrForm;
            // The values are written back to the instance for the same reason as in the distance
            // band: the loop reads text height and format from the instance.
            acrxEntryPoint.getBandStyle(profileView, "profiledata", acrxEntryPoint.bandName, ref linecolor, ref txtheight, ref _dbstrForm);
            acrxEntryPoint.bandtxtheight = txtheight;
            acrxEntryPoint.dbstrForm = _dbstrForm;

            List<double> viewSta = new List<double>();
            List<double> Sta = new List<double>();
            List<STAPRO> pros = new List<STAPRO>();

            // There is no sort here, because each label depends only on its own station, so the
            // list order does not change the result.
            acrxEntryPoint.getAllStation(profileView, DesignProfile, ExistingProfile, ref viewSta, ref Sta, ref pros);

            for (int i = 0; i < pros.Count; i++)
            {
                // Clipping and X position use oldval, while the label text comes from newval
                // through sokudenbandview. A station appears only where its oldval lies within the
                // clipped start and end.
                if (pros[i].oldval >= profileStart && pros[i].oldval <= profileEnd)
                {
                    double getsokudendview = 0.0;
                    string backstxt = string.Empty;

                    getsokudendview = pros[i].newval;
                    backstxt = acrxEntryPoint.sokudenbandview(getsokudendview);

                    // The tick and label geometry is the same as in the distance band: a top tick
                    // of bandtxtjiku length, a bottom tick of the same length, and a vertical
                    // centred label at half the band height.
                    Point3d l1 = new Point3d(pros[i].oldval - profileStart + varOriginBandp.X,
                        bandx + varOriginBandp.Y, 0);
                    Point3d l2 = new Point3d(pros[i].oldval - profileStart + varOriginBandp.X,
                        bandx - acrxEntryPoint.bandtxtjiku + varOriginBandp.Y, 0);

                    Point3d l3 = new Point3d(pros[i].oldval - profileStart + varOriginBandp.X,
                        0 + varOriginBandp.Y, 0);
                    Point3d l4 = new Point3d(pros[i].oldval - profileStart + varOriginBandp.X,
                        acrxEntryPoint.bandtxtjiku + varOriginBandp.Y, 0);
                    Line line1 = new Line(l1, l2);
                    Line line2 = new Line(l3, l4);
                    line1.ColorIndex = linecolor;
                    line2.ColorIndex = linecolor;

                    Point3d txt = new Point3d(pros[i].oldval - profileStart + varOriginBandp.X,
                        bandx / 2.0 + varOriginBandp.Y, 0);
                    MText mtext = new MText();
                    mtext.ColorIndex = linecolor;
                    mtext.Contents = backstxt;
                    mtext.Location = txt;
                    mtext.Rotation = Math.PI / 2.0;
                    mtext.TextHeight = acrxEntryPoint.bandtxtheight;

                    mtext.Attachment = AttachmentPoint.MiddleCenter;


                    line1.Layer = ltype;
                    line2.Layer = ltype;
                    mtext.Layer = ltype;
                    wd.Geometry.Draw(line1);
                    wd.Geometry.Draw(line2);
                    wd.Geometry.Draw(mtext);
                }
            }
        }//end drawsokuten
    }
}
