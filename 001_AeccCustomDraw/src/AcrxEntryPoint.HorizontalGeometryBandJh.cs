/*
 * Draws the horizontal-geometry band of a profile view through the WorldDraw it is given. For the
 * tangents, arcs, spirals and spiral-curve-spiral groups of the view's parent alignment that fall
 * in the visible station range, it draws centre-line pieces, curvature offset lines or sloped
 * ramps, R, A and L labels, and station markers. It first resolves the station range, band height,
 * layer, colour, text height and number format. It then makes one pass over the entities to choose
 * a curvature scale and a second pass to draw them, looking up neighbours by id to decide where
 * markers appear and where lines stop short.
 */
using System;
using Autodesk.AECC.Interop.Land;
using AcDb = Autodesk.AutoCAD.DatabaseServices;
using AcGi = Autodesk.AutoCAD.GraphicsInterface;
using AcGeo = Autodesk.AutoCAD.Geometry;

namespace AeccCustomDraw
{
    public partial class AcrxEntryPoint : AcGi.DrawableOverrule
    {
        /// <summary>
        /// 平面線形帯描画
        /// </summary>
        /// <param name="viewMode">viewMode</param>
        /// <param name="profileView">プロファイルビュー</param>
        /// <param name="nBandIndex">帯グラフ番号</param>
        /// <param name="varOriginBand">基準座標</param>
        /// <param name="titletxt">タイトルテキスト</param>
        private static void DrawHeimen(AeccDisplayOrientation viewMode, IAeccProfileView profileView, int nBandIndex, AcGeo.Point3d varOriginBand, string titletxt, bool Is2009, AcGi.WorldDraw wd, AcrxEntryPoint acrxEntryPoint)
        {
            // The alignment that owns the profile view supplies both the entity list walked below
            // and the station equations. oSE is handed by ref to every station conversion call in
            // this method, so one instance serves all of them.
            IAeccProfileView oProfileView = profileView;
            IAeccAlignment oAlign = oProfileView.Parent;
            IAeccStationEquations oSE = oAlign.StationEquations;
            // These two hold the profile view's raw start and end stations at first. After the
            // second pair of conversions they hold the range that every clipping test below
            // compares against.
            double dbStationStart;
            double dbStationEnd;
            // Placeholder band height only. It is replaced by the band style height after unit
            // conversion in processunits.
            double dbBandinitHeight = 50.0;//初始化带幅

            // Both values are read before any conversion. The conversions that follow overwrite
            // them in place, so the raw view stations are not available later in the method.
            dbStationStart = oProfileView.StationStart;
            dbStationEnd = oProfileView.StationEnd;

            // These first calls pass false and their results are discarded. The calls whose
            // results become the clipping range follow below.
            acrxEntryPoint.getBackSta(dbStationEnd, ref oSE, false);
            // The pairing is the same here and in the assignments below: the start always goes
            // through getBackSta1 and the end through getBackSta. Keep that pairing when editing
            // either pair.
            acrxEntryPoint.getBackSta1(dbStationStart, ref oSE, false);

            // dbStationStart and dbStationEnd are the visible station range. Every segment below
            // is clipped against this range.
            dbStationStart = acrxEntryPoint.getBackSta1(dbStationStart, ref oSE);
            // From here on these are the converted values. The tests below treat dbStationStart as
            // the lower limit and dbStationEnd as the upper one. An entity start equal to
            // dbStationStart counts as visible, while a start equal to dbStationEnd does not, so
            // an entity that begins exactly at the right edge is not drawn.
            dbStationEnd = acrxEntryPoint.getBackSta(dbStationEnd, ref oSE);
            // Only the style height of the band at nBandIndex is read here. It is a raw value that
            // goes through processunits before any geometry uses it, and dbHeight is not read
            // again after that conversion.
            double dbHeight = oProfileView.BandSet.Item(nBandIndex).BandStyle.Height;
            // dbBandinitHeight sets the vertical scale of the whole band. The centre line sits at
            // half of it, and marker sizes are fractions of it.
            dbBandinitHeight = acrxEntryPoint.processunits(dbHeight);


            IAeccDisplayStyle pIAeccDisplayStyle_Band = null;
            IAeccDisplayStyle pIAeccDisplayStyle_BandTitle = null;
            IAeccDisplayStyle pIAeccDisplayStyle_BandSiten = null;
            IAeccBandTitleStyle pIAeccBandTitleStyle_Title = null;
            IAeccProfile pBasicProfile = null;
            IAeccProfile pOutputProfile = null;
            // The band style lookups fill these by ref. Only the station-marker display style's
            // layer is used in this method.
            acrxEntryPoint.getBandCommonStyle(profileView, nBandIndex, ref pIAeccDisplayStyle_Band, ref pIAeccDisplayStyle_BandTitle, ref pIAeccDisplayStyle_BandSiten, ref pIAeccBandTitleStyle_Title, ref titletxt, ref pBasicProfile, ref pOutputProfile);

            // Every line, label and marker drawn below goes on this single layer. The lookup must
            // have filled the station-marker style, because reading Layer from a null reference
            // would throw before anything is drawn.
            string strLayerName = pIAeccDisplayStyle_BandSiten.Layer;

            // In the Is2009 case, the band origin X is taken from where the view places
            // dbStationStart. Otherwise DrawObiFrame draws the frame and updates varOriginBand
            // through ref.
            if (Is2009)
            {
                // FindXYAtStationAndElevation reports through out parameters, and ptZ is typed as
                // object. ptY and ptZ are ignored because only the drawing X of dbStationStart is
                // wanted.
                double ptX = 0, ptY = 0;
                object ptZ = null;
                // Elevation 0 is passed because the Y result is thrown away. The band keeps the Y
                // and Z of the origin that was passed in.
                profileView.FindXYAtStationAndElevation(dbStationStart, 0, out ptX, out ptY, out ptZ);
                varOriginBand = new AcGeo.Point3d(ptX, varOriginBand.Y, varOriginBand.Z);
            }
            else
            {
                // varOriginBand is passed by ref, so the origin that DrawObiFrame leaves in it is
                // the one all later coordinates use. The Is2009 branch makes no frame call from
                // this method, so only this path draws the frame here.
                acrxEntryPoint.DrawObiFrame(profileView, nBandIndex, ref varOriginBand, wd, 7);
            }

            //ファイルから色を取得
            int iColor = 256;
            // iColor starts at 256, which is the AutoCAD colour index for ByLayer. annoscale and
            // dbstrForm start from the instance's current values, and all three are handed to
            // getBandStyle as starting values through ref.
            double annoscale = acrxEntryPoint.bandtxtheight;
            string dbstrForm = acrxEntryPoint.dbstrForm;
            // getBandStyle may override the colour, text height and format. The results are
            // written back to the instance so later calls start from them.
            acrxEntryPoint.getBandStyle(profileView, "horizontalgeometry", acrxEntryPoint.bandName, ref iColor, ref annoscale, ref dbstrForm);
            acrxEntryPoint.bandtxtheight = annoscale;
            acrxEntryPoint.dbstrForm = dbstrForm;

            // pPreEntity and pNxtEntity are scratch references used by every case of the drawing
            // loop. The spiral and arc end-marker code even uses pPreEntity to hold the following
            // entity. Each case sets them to null before a lookup, so a neighbour left over from
            // an earlier entity is not read by mistake.
            IAeccAlignmentEntity pPreEntity = null;
            IAeccAlignmentEntity pNxtEntity = null;
            // prevType and nexType are used only in the arc case. There they are preset to aeccArc
            // before any lookup, so a missing neighbour counts as not a spiral and does not
            // suppress a tick.
            AeccAlignmentEntityType prevType;
            AeccAlignmentEntityType nexType;
            // EntityBefore and EntityAfter hold the arc's neighbour ids while its ticks are
            // decided. An id of 0 or less leaves either neighbour null. An after id above the
            // entity count does the same.
            int EntityBefore = 0;
            int EntityAfter = 0;
            // gphm is reassigned to a new CGPCirLineHM for every station marker, so no marker
            // object or its settings carry over from one entity to the next.
            AeccCustomDraw.Logic.CGPCirLineHM gphm;
            // sourcestr holds whichever label or marker text is being built at the moment and is
            // overwritten before each use.
            string sourcestr;

            // oAlignEnts is indexed by position with Item in both loops, while neighbours are
            // fetched by id with EntityAtId. nCount2 serves as the loop bound and also as the
            // upper limit accepted for a following entity's id.
            IAeccAlignmentEntities oAlignEnts = oAlign.Entities;
            int nCount2 = 0;
            int i2 = 0;
            // rate scales curvature to band offset: a radius R is drawn 1000 * rate / R above or
            // below the centre line. It starts at 10 and only ever decreases.
            double rate = 10.0;
            //计算该线形段的数量
            nCount2 = oAlignEnts.Count;
            // The first pass only adjusts rate. The halving stops once 1000 * rate / |R| is at
            // most 0.45 of the band height, which keeps an arc's offset within nine tenths of the
            // half band. Because rate never grows, the smallest radius decides the final value.
            // Example with height 50: the limit is about 44.44 * rate. A radius of 300 fails at
            // rate 10 (444.4) and passes at rate 5 (222.2). It is then drawn 1000 * 5 / 300, about
            // 16.67, from the centre line, inside the 22.5 half height.
            for (i2 = 0; i2 < nCount2; i2++)
            {
                // mType selects the handling. Entity types other than a plain arc or a
                // spiral-curve-spiral group leave rate untouched in this pass.
                IAeccAlignmentEntity pntLF = oAlignEnts.Item(i2);
                AeccAlignmentEntityType mType = pntLF.Type;
                switch (mType)
                {
                    case AeccAlignmentEntityType.aeccArc:
                        // A failed cast leaves pArcEntity null, and the entity is then skipped
                        // without affecting rate.
                        IAeccAlignmentArc pArcEntity = pntLF as IAeccAlignmentArc;
                        if (pArcEntity != null)
                        {
                            double iradus = 0.0;
                            // The sign of Radius does not matter here because the halving loop
                            // compares its absolute value.
                            iradus = pArcEntity.Radius;
                            //比率ratio
                            while (Math.Abs(iradus) < 1.0 * rate * 1000.0 * 2 / (dbBandinitHeight * 9.0 / 10.0))
                                rate = rate / 2.0;
                        }
                        break;
                    // For a spiral-curve-spiral group, only the central arc's radius limits the
                    // scale. Standalone spirals are not checked here.
                    case AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup:
                        IAeccAlignmentSCSGroup pSCS = pntLF as IAeccAlignmentSCSGroup;
                        IAeccAlignmentArc pCurArc;
                        // Only the group's Arc is read. The in and out spirals of the group play
                        // no part in choosing rate.
                        pCurArc = pSCS.Arc;
                        if (pCurArc != null)
                        {
                            double rc = 0.0;
                            rc = pCurArc.Radius;
                            // This is the same bound as for a plain arc, so a group arc and a
                            // plain arc of equal radius lead to the same rate.
                            while (Math.Abs(rc) < 1.0 * rate * 1000.0 * 2 / (dbBandinitHeight * 9.0 / 10.0))
                                rate = rate / 2.0;
                        }
                        break;
                    default:
                        break;
                }
            }

            // dbStationMin and dbStationMax hold the current entity's start and end stations.
            // Every drawing case overwrites them, so their values never carry meaning from one
            // entity to the next.
            double dbStationMin = 0.0;
            double dbStationMax = 0.0;
            // Despite their names, ptTopTextMid and ptTopTextMid2 serve as the two ends of
            // whichever centre-line piece, tick or offset line is about to be drawn.
            // ptBottomTextMid serves as the anchor of the current label.
            AcGeo.Point3d ptTopTextMid = new AcGeo.Point3d();
            AcGeo.Point3d ptTopTextMid2 = new AcGeo.Point3d();
            AcGeo.Point3d ptStartStation = new AcGeo.Point3d();
            AcGeo.Point3d ptEndStation = new AcGeo.Point3d();
            AcGeo.Point3d ptBottomTextMid = new AcGeo.Point3d();
            // Both end points start on the band centre line at the band origin. They are reused
            // and overwritten entity by entity, so each branch below must set every coordinate it
            // relies on.
            ptStartStation = new AcGeo.Point3d(varOriginBand.X, dbBandinitHeight / 2 + varOriginBand.Y, varOriginBand.Z);
            // ptEndStation starts with Z 0, while ptStartStation takes the origin Z. Many later
            // branches copy Z from the previous value, so these starting Z values can carry into
            // drawn points.
            ptEndStation = new AcGeo.Point3d(varOriginBand.X, dbBandinitHeight / 2 + varOriginBand.Y, 0);
            // This second pass draws each entity in alignment order. Station maps to X one-to-one:
            // x = station - dbStationStart + varOriginBand.X.
            for (i2 = 0; i2 < nCount2; i2++)
            {
                // Entities are drawn in index order, and each case computes its own endpoints.
                // Where a branch reuses a coordinate it did not set, the value comes from whatever
                // entity was drawn before.
                IAeccAlignmentEntity pntDAILK = oAlignEnts.Item(i2);
                AeccAlignmentEntityType mType2 = pntDAILK.Type;
                switch (mType2)
                {
                    case AeccAlignmentEntityType.aeccTangent:
                        // A tangent produces one centre-line piece and two labels but never a
                        // station marker. Any marker at its ends is drawn by the neighbouring arc,
                        // spiral or group, so a tangent-to-tangent junction gets none.
                        IAeccAlignmentTangent pTangentEntity = pntDAILK as IAeccAlignmentTangent;
                        if (pTangentEntity != null)
                        {
                            dbStationMin = pTangentEntity.StartingStation;
                            dbStationMax = pTangentEntity.EndingStation;

                            //确定图层上画1M横线的端点
                            bool adddownlineflag = false;
                            // There are three visibility cases. The segment starts inside the
                            // range; it ends inside the range; or it spans the whole range. In the
                            // first case, an end past dbStationEnd is clipped to dbStationEnd. In
                            // the other two, the start is clipped to the band origin.
                            if (dbStationMin >= dbStationStart && dbStationMin < dbStationEnd)
                            {
                                // Worked example with a view from 100 to 300. A tangent from 250
                                // to 400 starts at x = 150 + origin X, and its end is clipped to
                                // start X + 50, the X of station 300. One from 50 to 150 takes the
                                // second case and runs from origin X to origin X + 50. One from 50
                                // to 400 takes the third case and covers origin X to origin X +
                                // 200.
                                ptStartStation = new AcGeo.Point3d(dbStationMin - dbStationStart + varOriginBand.X, ptStartStation.Y, ptStartStation.Z);
                                if (dbStationMax >= dbStationStart && dbStationMax <= dbStationEnd)
                                {
                                    ptEndStation = new AcGeo.Point3d(ptStartStation.X + dbStationMax - dbStationMin, ptEndStation.Y, ptEndStation.Z);
                                }
                                else
                                {
                                    ptEndStation = new AcGeo.Point3d(ptStartStation.X + dbStationEnd - dbStationMin, ptEndStation.Y, ptEndStation.Z);
                                }
                                adddownlineflag = true;
                            }

                            else if (dbStationMax > dbStationStart && dbStationMax < dbStationEnd)
                            {
                                adddownlineflag = true;
                                ptStartStation = new AcGeo.Point3d(varOriginBand.X, ptStartStation.Y, ptStartStation.Z);
                                ptEndStation = new AcGeo.Point3d(ptStartStation.X + dbStationMax - dbStationStart, ptEndStation.Y, ptEndStation.Z);
                            }
                            else if (dbStationStart > dbStationMin && dbStationStart < dbStationMax)
                            {
                                adddownlineflag = true;
                                ptStartStation = new AcGeo.Point3d(varOriginBand.X, ptStartStation.Y, ptStartStation.Z);
                                ptEndStation = new AcGeo.Point3d(ptStartStation.X + dbStationEnd - dbStationStart, ptEndStation.Y, ptEndStation.Z);
                            }
                            else
                            {
                                // An entity entirely outside the range ends up here. So does one
                                // that only touches it at a limit, such as a tangent ending
                                // exactly at dbStationStart or starting exactly at dbStationEnd.
                                // Nothing is drawn for it.
                                adddownlineflag = false;
                            }


                            if (adddownlineflag)
                            {
                                // A tangent has no curvature, so both ends lie on the centre line.
                                ptEndStation = new AcGeo.Point3d(ptEndStation.X, dbBandinitHeight / 2 + varOriginBand.Y, ptEndStation.Z);
                                ptStartStation = new AcGeo.Point3d(ptStartStation.X, dbBandinitHeight / 2 + varOriginBand.Y, ptStartStation.Z);

                                // The neighbour ids come from the tangent itself. They are used
                                // only to decide the pullbacks and draw nothing for the
                                // neighbours.
                                int iPreEntityId = 0;
                                iPreEntityId = pTangentEntity.EntityBefore;
                                int iNxtEntityId = 0;
                                iNxtEntityId = pTangentEntity.EntityAfter;
                                pPreEntity = null;
                                pNxtEntity = null;
                                // Neighbour ids are looked up only when positive. The following id
                                // must also not exceed the entity count, so the first and last
                                // entities get a null neighbour.
                                if (iPreEntityId > 0)
                                    pPreEntity = oAlignEnts.EntityAtId(iPreEntityId);
                                if (iNxtEntityId <= nCount2 && iNxtEntityId > 0)
                                    pNxtEntity = oAlignEnts.EntityAtId(iNxtEntityId);

                                // The pulled-back copies are made here so that ptStartStation and
                                // ptEndStation keep the unshortened ends. The label X below is the
                                // midpoint of those unshortened ends, not of the drawn line.
                                ptTopTextMid = new AcGeo.Point3d(ptStartStation.X, ptStartStation.Y, ptStartStation.Z);
                                ptTopTextMid2 = new AcGeo.Point3d(ptEndStation.X, ptEndStation.Y, ptEndStation.Z);
                                // Next to an arc or spiral group, the line is pulled back by the
                                // marker circle radius (height * 1.5 / 20, which is 3.75 for a
                                // height of 50) so it stops at the junction marker instead of
                                // crossing it.
                                if (pPreEntity != null)
                                {
                                    AeccAlignmentEntityType mprType = pPreEntity.Type;
                                    if (
                                        mprType == AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup ||
                                        mprType == AeccAlignmentEntityType.aeccArc
                                        )
                                    {
                                        if (dbStationMin >= dbStationStart && dbStationMin <= dbStationEnd)
                                        {
                                            // The start is pulled back only when the tangent's own
                                            // start is on screen. A start clipped to the origin is
                                            // not a junction, so there is no marker there to
                                            // avoid. With height 50 the line begins 3.75 to the
                                            // right of the junction.
                                            ptTopTextMid = new AcGeo.Point3d(ptTopTextMid.X + dbBandinitHeight * 1.5 / 20, ptTopTextMid.Y, ptTopTextMid.Z);
                                        }
                                    }
                                }
                                if (pNxtEntity != null)
                                {
                                    AeccAlignmentEntityType mnxtType = pNxtEntity.Type;
                                    if (
                                        mnxtType == AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup ||
                                        mnxtType == AeccAlignmentEntityType.aeccArc
                                        )
                                    {
                                        // The condition tests dbStationMax against the start and
                                        // dbStationMin against the end, so it holds whenever the
                                        // segment overlaps the visible range.
                                        if (dbStationMax >= dbStationStart && dbStationMin <= dbStationEnd)
                                        {
                                            // This pullback uses the already clipped end X. So
                                            // when the tangent runs past dbStationEnd, the line
                                            // still stops one marker radius short of the view end.
                                            ptTopTextMid2 = new AcGeo.Point3d(ptTopTextMid2.X - dbBandinitHeight * 1.5 / 20, ptTopTextMid2.Y, ptTopTextMid2.Z);
                                        }
                                    }
                                }
                                // These Line objects are only handed to wd.Geometry.Draw for
                                // display. None of them is added to a database in this method.
                                AcDb.Line pLine = new AcDb.Line(ptTopTextMid, ptTopTextMid2);
                                pLine.Layer = strLayerName;
                                pLine.ColorIndex = (int)iColor;
                                wd.Geometry.Draw(pLine);
                                // The R label here and the L label below share colour, layer and
                                // text height. Only Align, text and Y position differ between
                                // them.
                                AeccCustomDraw.Logic.CMText mText = new AeccCustomDraw.Logic.CMText();
                                mText.LayerName = strLayerName;
                                mText.Color = (ushort)iColor;
                                mText.Align = 8;
                                // A tangent is labelled with an infinite radius above the centre
                                // line and its length below it. Both labels are centred on the
                                // visible part and offset by 0.1 text height.
                                mText.TextString = "R=∞";
                                mText.TextHeight = acrxEntryPoint.bandtxtheight;

                                // Example: with text height 2.5 the R label anchor sits 0.25 above
                                // the centre line, at the mid X of the visible part. Z is fixed at
                                // 0 for this anchor.
                                ptBottomTextMid = new AcGeo.Point3d((ptStartStation.X + ptEndStation.X) / 2, ptStartStation.Y + acrxEntryPoint.bandtxtheight * 0.1, 0);
                                mText.Location = ptBottomTextMid;
                                mText.Create(wd);


                                //L mText带幅下部
                                AeccCustomDraw.Logic.CMText mText2 = new AeccCustomDraw.Logic.CMText();
                                mText2.LayerName = strLayerName;
                                mText2.Color = (ushort)iColor;
                                mText2.Align = 2;
                                double outl = 0;
                                outl = pTangentEntity.Length;
                                // F3 gives three decimals, so a length of 123.4567 prints as
                                // L=123.457. string.Format uses the current culture, which decides
                                // the decimal separator. The value is the whole tangent's length
                                // even when only part of it is visible.
                                sourcestr = string.Format("L={0:F3}", outl);
                                mText2.TextString = sourcestr;
                                mText2.TextHeight = acrxEntryPoint.bandtxtheight;
                                // Only Y changes for the L label. X stays at the R label's mid X,
                                // so the two labels line up vertically.
                                ptBottomTextMid = new AcGeo.Point3d(ptBottomTextMid.X, ptStartStation.Y - acrxEntryPoint.bandtxtheight * 0.1, ptBottomTextMid.Z);
                                mText2.Location = ptBottomTextMid;
                                mText2.Create(wd);

                            }
                        }

                        break;
                    case AeccAlignmentEntityType.aeccArc:
                        // An arc draws a centre-line piece and an offset line at 1000 * rate / R.
                        // It may also draw vertical ticks joining the two and station markers at
                        // its ends, each subject to visibility and neighbour rules.
                        IAeccAlignmentArc pArcEntity2 = pntDAILK as IAeccAlignmentArc;
                        if (pArcEntity2 != null)
                        {
                            double rc2 = 0.0;
                            rc2 = pArcEntity2.Radius;
                            dbStationMin = pArcEntity2.StartingStation;
                            // Example: with rate 5, a clockwise arc of radius 250 gives an offset
                            // of +20 and a counterclockwise one gives -20. With height 50, the
                            // offset line lies at origin Y + 45 or origin Y + 5.
                            dbStationMax = pArcEntity2.EndingStation;

                            // Counterclockwise arcs get a negative radius, so 1000 * rate / rc2
                            // places them below the centre line and clockwise arcs above it.
                            if (!pArcEntity2.Clockwise)
                                rc2 = -1.0 * rc2;
                            //确定绘制1M横线端点
                            bool adddownlineflag2 = false;
                            // These are the same three visibility cases as for the tangent. Only
                            // the first case here also considers a start tick and a start marker,
                            // because only there is the arc's start on screen.
                            if (dbStationMin >= dbStationStart && dbStationMin < dbStationEnd)
                            {
                                IAeccAlignmentEntity pxPreEntity = null;
                                IAeccAlignmentEntity pxNxtEntity = null;
                                ptStartStation = new AcGeo.Point3d(dbStationMin - dbStationStart + varOriginBand.X, ptStartStation.Y, ptStartStation.Z);
                                if (dbStationMax >= dbStationStart && dbStationMax <= dbStationEnd)
                                {
                                    ptEndStation = new AcGeo.Point3d(ptStartStation.X + dbStationMax - dbStationMin, ptEndStation.Y, ptEndStation.Z);
                                    // When the whole arc is visible, a vertical tick joins the
                                    // offset level to the centre line at the arc end. It is
                                    // skipped if either neighbour is a spiral, because the
                                    // spiral's sloped line already makes that connection.
                                    ptTopTextMid = new AcGeo.Point3d(dbStationMax - dbStationStart + varOriginBand.X, dbBandinitHeight / 2 + 1000.0 * rate / rc2 + varOriginBand.Y, ptTopTextMid.Z);
                                    ptTopTextMid2 = new AcGeo.Point3d(ptTopTextMid.X, dbBandinitHeight / 2 + varOriginBand.Y, ptTopTextMid.Z);
                                    // The neighbour lookups in this block serve only the end tick.
                                    // The start tick further down repeats them into separate
                                    // variables.
                                    EntityBefore = 0;
                                    EntityAfter = 0;
                                    EntityBefore = pArcEntity2.EntityBefore;
                                    EntityAfter = pArcEntity2.EntityAfter;
                                    pPreEntity = null;
                                    pNxtEntity = null;
                                    if (EntityBefore > 0)
                                        pPreEntity = oAlignEnts.EntityAtId(EntityBefore);
                                    if (EntityAfter <= nCount2 && EntityAfter > 0)
                                        pNxtEntity = oAlignEnts.EntityAtId(EntityAfter);
                                    prevType = AeccAlignmentEntityType.aeccArc;
                                    nexType = AeccAlignmentEntityType.aeccArc;
                                    if (pPreEntity != null)
                                        prevType = pPreEntity.Type;
                                    if (pNxtEntity != null)
                                        nexType = pNxtEntity.Type;

                                    if (prevType != AeccAlignmentEntityType.aeccSpiral && nexType != AeccAlignmentEntityType.aeccSpiral)
                                    {
                                        AcDb.Line TopLine = new AcDb.Line(ptTopTextMid, ptTopTextMid2);
                                        TopLine.Layer = strLayerName;
                                        TopLine.ColorIndex = (int)iColor;
                                        wd.Geometry.Draw(TopLine);
                                    }
                                }
                                else
                                {
                                    // When the arc runs past dbStationEnd, its end is clipped and
                                    // no end tick is drawn, since the true arc end is off screen.
                                    ptEndStation = new AcGeo.Point3d(ptStartStation.X + dbStationEnd - dbStationMin, ptEndStation.Y, ptEndStation.Z);

                                }
                                // In this case the arc start is known to be visible. So the start
                                // tick and the start marker are considered whether or not the end
                                // was clipped.
                                adddownlineflag2 = true;
                                // This is the same vertical tick at the arc start, drawn under the
                                // same no-spiral-neighbour rule.
                                ptTopTextMid = new AcGeo.Point3d(ptStartStation.X, dbBandinitHeight / 2 + 1000.0 * rate / rc2 + varOriginBand.Y, ptTopTextMid.Z);
                                ptTopTextMid2 = new AcGeo.Point3d(ptStartStation.X, dbBandinitHeight / 2 + varOriginBand.Y, ptTopTextMid2.Z);
                                // These lookups go into pxPreEntity and pxNxtEntity. The start
                                // tick is skipped if either neighbour is a spiral, by the same
                                // rule as the end tick.
                                EntityBefore = 0;
                                EntityAfter = 0;
                                EntityBefore = pArcEntity2.EntityBefore;
                                EntityAfter = pArcEntity2.EntityAfter;
                                pxPreEntity = null;
                                pxNxtEntity = null;
                                if (EntityBefore > 0)
                                    pxPreEntity = oAlignEnts.EntityAtId(EntityBefore);
                                if (EntityAfter <= nCount2 && EntityAfter > 0)
                                    pxNxtEntity = oAlignEnts.EntityAtId(EntityAfter);
                                prevType = AeccAlignmentEntityType.aeccArc;
                                nexType = AeccAlignmentEntityType.aeccArc;
                                if (pxPreEntity != null)
                                    prevType = pxPreEntity.Type;
                                if (pxNxtEntity != null)
                                    nexType = pxNxtEntity.Type;

                                if (prevType != AeccAlignmentEntityType.aeccSpiral && nexType != AeccAlignmentEntityType.aeccSpiral)
                                {
                                    AcDb.Line TopLine = new AcDb.Line(ptTopTextMid, ptTopTextMid2);
                                    TopLine.Layer = strLayerName;
                                    TopLine.ColorIndex = (int)iColor;
                                    wd.Geometry.Draw(TopLine);
                                }

                                // The start marker depends only on the entity before the arc. This
                                // lookup checks only that the id is positive.
                                int iBeforeEntityId = 0;
                                iBeforeEntityId = pArcEntity2.EntityBefore;
                                pPreEntity = null;
                                if (iBeforeEntityId > 0)
                                {
                                    pPreEntity = oAlignEnts.EntityAtId(iBeforeEntityId);
                                }
                                if (pPreEntity != null)
                                {
                                    AeccAlignmentEntityType nType = pPreEntity.Type;
                                    int tpflags = 0;
                                    // tpflags stays 0 for a spiral or any type not named here. The
                                    // test below still excludes a spiral by type, so a start
                                    // marker also appears after a type outside the four handled
                                    // ones, not only after a tangent.
                                    if (nType == AeccAlignmentEntityType.aeccTangent)
                                        tpflags = 0;
                                    else if (nType == AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup ||
                                        nType == AeccAlignmentEntityType.aeccArc)
                                        tpflags = 1;
                                    // A start-of-arc station marker is drawn only after a tangent
                                    // (HatchType 0). After another curve, the marker from that
                                    // curve's end already stands at this station.
                                    if (tpflags == 0 && nType != AeccAlignmentEntityType.aeccSpiral)
                                    {
                                        gphm = new AeccCustomDraw.Logic.CGPCirLineHM();
                                        gphm.LayerName = strLayerName;
                                        gphm.Color = (ushort)iColor;
                                        // Marker text is the station converted through the station
                                        // equations and then formatted by sokudenview.
                                        sourcestr = acrxEntryPoint.sokudenview(acrxEntryPoint.getAheadSta(dbStationMin, ref oSE));
                                        gphm.TextString = sourcestr;
                                        // The marker circle radius is height * 1.5 / 20. The
                                        // centre-line pullbacks elsewhere use the same value, so
                                        // the two must stay equal.
                                        gphm.Radius = dbBandinitHeight * 1.5 / 20.0;
                                        gphm.HatchType = (Int64)tpflags;
                                        // LineLength is half the band height. This equals the
                                        // distance from the band origin Y to the centre line where
                                        // Outpos sits.
                                        gphm.LineLength = dbBandinitHeight / 2;
                                        gphm.TextHeight = acrxEntryPoint.bandtxtheight;

                                        gphm.Outpos = new AcGeo.Point3d(dbStationMin - dbStationStart + varOriginBand.X, dbBandinitHeight / 2 + varOriginBand.Y, 0.0);
                                        // Each marker gets a new, empty BlockTableRecord object
                                        // before Create is called with the WorldDraw. The record
                                        // is not added to any database here.
                                        gphm.BlockTableRecord = new AcDb.BlockTableRecord();
                                        gphm.Create(wd);
                                    }
                                }
                            }
                            else if (dbStationMax > dbStationStart && dbStationMax < dbStationEnd)
                            {
                                // The arc began before the view. Its start is clipped to the
                                // origin, so no start tick or start marker is drawn, but the tick
                                // at the visible arc end is still considered.
                                adddownlineflag2 = true;
                                ptStartStation = new AcGeo.Point3d(varOriginBand.X, ptStartStation.Y, ptStartStation.Z);
                                ptEndStation = new AcGeo.Point3d(ptStartStation.X + dbStationMax - dbStationStart, ptEndStation.Y, ptEndStation.Z);

                                ptTopTextMid = new AcGeo.Point3d(dbStationMax - dbStationStart + varOriginBand.X, dbBandinitHeight / 2 + 1000.0 * rate / rc2 + varOriginBand.Y, ptTopTextMid.Z);
                                ptTopTextMid2 = new AcGeo.Point3d(ptTopTextMid.X, dbBandinitHeight / 2 + varOriginBand.Y, ptTopTextMid2.Z);
                                // These lookups repeat those of the first case and feed the same
                                // no-spiral-neighbour rule for the end tick.
                                EntityBefore = 0;
                                EntityAfter = 0;
                                EntityBefore = pArcEntity2.EntityBefore;
                                EntityAfter = pArcEntity2.EntityAfter;
                                pPreEntity = null;
                                pNxtEntity = null;
                                if (EntityBefore > 0)
                                    pPreEntity = oAlignEnts.EntityAtId(EntityBefore);
                                if (EntityAfter <= nCount2 && EntityAfter > 0)
                                    pNxtEntity = oAlignEnts.EntityAtId(EntityAfter);
                                prevType = AeccAlignmentEntityType.aeccArc;
                                nexType = AeccAlignmentEntityType.aeccArc;
                                if (pPreEntity != null)
                                    prevType = pPreEntity.Type;
                                if (pNxtEntity != null)
                                    nexType = pNxtEntity.Type;

                                if (prevType != AeccAlignmentEntityType.aeccSpiral && nexType != AeccAlignmentEntityType.aeccSpiral)
                                {
                                    AcDb.Line TopLine = new AcDb.Line(ptTopTextMid, ptTopTextMid2);
                                    TopLine.Layer = strLayerName;
                                    TopLine.ColorIndex = (int)iColor;
                                    wd.Geometry.Draw(TopLine);
                                }
                            }

                            else if (dbStationStart > dbStationMin && dbStationStart < dbStationMax)
                            {
                                // The view lies entirely inside the arc. Both ends are clipped, so
                                // only the centre-line piece, the offset line and the labels are
                                // drawn, with no ticks and, since the end test below fails, no
                                // markers.
                                adddownlineflag2 = true;
                                ptStartStation = new AcGeo.Point3d(varOriginBand.X, ptStartStation.Y, ptStartStation.Z);
                                ptEndStation = new AcGeo.Point3d(ptStartStation.X + dbStationEnd - dbStationStart, ptEndStation.Y, ptEndStation.Z);
                            }
                            else
                            {
                                // An arc outside the range draws no lines. The end-marker test
                                // below still passes for an arc that ends exactly at
                                // dbStationStart, which puts a marker at the origin X.
                                adddownlineflag2 = false;
                            }

                            // An end-of-arc marker is drawn whenever the arc end is visible,
                            // unless a spiral follows. HatchType is 2 before a tangent and 1
                            // before an arc or group, so a curve-to-curve junction gets one
                            // marker.
                            if (dbStationMax >= dbStationStart && dbStationMax <= dbStationEnd)
                            {
                                int iAfterEntityId = 0;
                                // The end marker depends on the entity after the arc. Its id is
                                // accepted only if it is between 1 and the entity count.
                                iAfterEntityId = pArcEntity2.EntityAfter;
                                // pPreEntity is reused here to hold the entity after the arc.
                                pPreEntity = null;
                                if (iAfterEntityId > 0 && iAfterEntityId <= nCount2)
                                {
                                    pPreEntity = oAlignEnts.EntityAtId(iAfterEntityId);
                                }
                                if (pPreEntity != null)
                                {
                                    AeccAlignmentEntityType nType = pPreEntity.Type;
                                    int tpflags = 0;
                                    // Any type not named here keeps tpflags 0 and still gets a
                                    // marker. Only a following spiral is kept out, by the type
                                    // test below.
                                    if (nType == AeccAlignmentEntityType.aeccTangent)
                                        tpflags = 2;
                                    else if (nType == AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup ||
                                        nType == AeccAlignmentEntityType.aeccArc)
                                        tpflags = 1;
                                    if (nType != AeccAlignmentEntityType.aeccSpiral)
                                    {
                                        gphm = new AeccCustomDraw.Logic.CGPCirLineHM();
                                        gphm.LayerName = strLayerName;
                                        gphm.Color = (ushort)iColor;
                                        // As with the start marker, the text is the converted
                                        // station while Outpos uses the raw dbStationMax.
                                        sourcestr = acrxEntryPoint.sokudenview(acrxEntryPoint.getAheadSta(dbStationMax, ref oSE));
                                        gphm.TextString = sourcestr;
                                        gphm.Radius = dbBandinitHeight * 1.5 / 20.0;
                                        gphm.HatchType = (Int64)tpflags;
                                        gphm.LineLength = dbBandinitHeight / 2;
                                        gphm.TextHeight = acrxEntryPoint.bandtxtheight;

                                        gphm.Outpos = new AcGeo.Point3d(dbStationMax - dbStationStart + varOriginBand.X, dbBandinitHeight / 2 + varOriginBand.Y, 0.0);
                                        gphm.BlockTableRecord = new AcDb.BlockTableRecord();
                                        gphm.Create(wd);
                                    }
                                }
                            }
                            // The centre-line piece, the offset line and both labels are drawn
                            // whenever one of the three visibility cases applied, whichever one it
                            // was.
                            if (adddownlineflag2)
                            {
                                // Both ends are reset to the centre line first. ptStartStation and
                                // ptEndStation may still carry ramp heights from an earlier spiral
                                // or group, and the centre-line piece must be level.
                                ptEndStation = new AcGeo.Point3d(ptEndStation.X, dbBandinitHeight / 2 + varOriginBand.Y, ptEndStation.Z);
                                ptStartStation = new AcGeo.Point3d(ptStartStation.X, dbBandinitHeight / 2 + varOriginBand.Y, ptStartStation.Z);

                                int iPreEntityId = 0;
                                iPreEntityId = pArcEntity2.EntityBefore;
                                int iNxtEntityId = 0;
                                iNxtEntityId = pArcEntity2.EntityAfter;
                                // This third set of neighbour lookups is used only for the
                                // pullbacks of the centre-line piece.
                                pPreEntity = null;
                                pNxtEntity = null;
                                if (iPreEntityId > 0)
                                    pPreEntity = oAlignEnts.EntityAtId(iPreEntityId);
                                if (iNxtEntityId <= nCount2 && iNxtEntityId > 0)
                                    pNxtEntity = oAlignEnts.EntityAtId(iNxtEntityId);

                                // For an arc, the first line drawn is the centre-line part; the
                                // second is the same span shifted by the arc offset.
                                ptTopTextMid = new AcGeo.Point3d(ptStartStation.X, ptStartStation.Y, ptStartStation.Z);
                                ptTopTextMid2 = new AcGeo.Point3d(ptEndStation.X, ptEndStation.Y, ptEndStation.Z);

                                if (pPreEntity != null)
                                {
                                    AeccAlignmentEntityType nowType = pPreEntity.Type;
                                    if (
                                        nowType == AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup ||
                                        nowType == AeccAlignmentEntityType.aeccArc
                                    )
                                    {
                                        if (dbStationMin >= dbStationStart && dbStationMin <= dbStationEnd)
                                        {
                                            // Example with height 50: after an arc or group, the
                                            // centre-line piece starts 3.75 to the right of the
                                            // arc's visible start.
                                            ptTopTextMid = new AcGeo.Point3d(ptTopTextMid.X + dbBandinitHeight * 1.5 / 20, ptTopTextMid.Y, ptTopTextMid.Z);
                                        }
                                    }
                                }
                                if (pNxtEntity != null)
                                {
                                    AeccAlignmentEntityType nowType = pNxtEntity.Type;
                                    if (
                                        nowType == AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup ||
                                        nowType == AeccAlignmentEntityType.aeccArc
                                        )
                                    {
                                        if (dbStationMax >= dbStationStart && dbStationMin <= dbStationEnd)
                                        {
                                            // This uses the same overlap condition as the tangent.
                                            // So the pullback also applies when the arc end has
                                            // been clipped at dbStationEnd.
                                            ptTopTextMid2 = new AcGeo.Point3d(ptTopTextMid2.X - dbBandinitHeight * 1.5 / 20, ptTopTextMid2.Y, ptTopTextMid2.Z);
                                        }
                                    }
                                }
                                AcDb.Line pLine = new AcDb.Line(ptTopTextMid, ptTopTextMid2);
                                pLine.Layer = strLayerName;
                                pLine.ColorIndex = (int)iColor;
                                wd.Geometry.Draw(pLine);


                                // The offset line keeps the pulled-back X values, so it lines up
                                // with the centre-line part beneath it.
                                ptTopTextMid = new AcGeo.Point3d(ptTopTextMid.X, ptTopTextMid.Y + 1000.0 * rate / rc2, ptTopTextMid.Z);
                                // The second end copies the already shifted Y of ptTopTextMid, so
                                // the offset line stays level across the arc's visible span.
                                ptTopTextMid2 = new AcGeo.Point3d(ptTopTextMid2.X, ptTopTextMid.Y, ptTopTextMid2.Z);
                                AcDb.Line pLine2 = new AcDb.Line(ptTopTextMid, ptTopTextMid2);
                                pLine2.Layer = strLayerName;
                                pLine2.ColorIndex = (int)iColor;
                                wd.Geometry.Draw(pLine2);

                                AeccCustomDraw.Logic.CMText mText = new AeccCustomDraw.Logic.CMText();
                                mText.LayerName = strLayerName;
                                mText.Color = (ushort)iColor;
                                mText.Align = 8;

                                // The radius label shows |R|. The sign only chooses the side of
                                // the centre line.
                                sourcestr = string.Format("R={0:F3}", Math.Abs(rc2));
                                mText.TextString = sourcestr;
                                mText.TextHeight = acrxEntryPoint.bandtxtheight;
                                // Both the R and L labels sit on the offset line, with R 0.1 text
                                // height above it and L 0.1 text height below it.
                                ptBottomTextMid = new AcGeo.Point3d((ptStartStation.X + ptEndStation.X) / 2, dbBandinitHeight / 2 + 1000.0 * rate / rc2 + acrxEntryPoint.bandtxtheight * 0.1 + varOriginBand.Y, ptBottomTextMid.Z);
                                mText.Location = ptBottomTextMid;
                                mText.Create(wd);

                                //L mText带幅下部
                                AeccCustomDraw.Logic.CMText mText2 = new AeccCustomDraw.Logic.CMText();
                                mText2.LayerName = strLayerName;
                                mText2.Color = (ushort)iColor;
                                mText2.Align = 2;
                                double outl = 0;
                                // The L label gives the full arc length read from the entity, not
                                // the length of the visible part.
                                outl = pArcEntity2.Length;
                                sourcestr = string.Format("L={0:F3}", outl);
                                mText2.TextString = sourcestr;
                                mText2.TextHeight = acrxEntryPoint.bandtxtheight;
                                // Example: with height 50, rate 5, rc2 250 and text height 2.5, R
                                // sits at origin Y + 45.25 and L at origin Y + 44.75.
                                ptBottomTextMid = new AcGeo.Point3d(ptBottomTextMid.X, dbBandinitHeight / 2 + 1000.0 * rate / rc2 - acrxEntryPoint.bandtxtheight * 0.1 + varOriginBand.Y, ptBottomTextMid.Z);
                                mText2.Location = ptBottomTextMid;
                                mText2.Create(wd);
                            }
                        }
                        break;
                    case AeccAlignmentEntityType.aeccSpiral:

                        // A standalone spiral draws a centre-line reference piece and a sloped
                        // ramp between the centre line and its curvature offset. It adds A and L
                        // labels along the ramp and may draw station markers at its ends.
                        IAeccAlignmentSpiral pSpiralEntity = null;
                        pSpiralEntity = pntDAILK as IAeccAlignmentSpiral;
                        if (pSpiralEntity != null)
                        {
                            AeccAlignmentSpiralDirectionType mrotats;
                            double rc = 0;
                            double dbSpiralOut = 0;
                            double dbWithRdiIn = 0.0;
                            double dbWithRdiOut = 0.0;
                            double dbABZZ = 0;
                            int iRadflg = 0;
                            // Length and A are read up front. Length feeds only the L label and A
                            // feeds only the A label, so neither affects the geometry.
                            dbSpiralOut = pSpiralEntity.Length;
                            dbABZZ = pSpiralEntity.A;
                            dbWithRdiIn = pSpiralEntity.RadiusIn;
                            // An infinite radius (the tangent end) is treated
                            // as 0. iRadflg records the end where this happened: 0 for the in end
                            // or neither end, 1 for the out end.
                            if (double.IsInfinity(dbWithRdiIn))
                            {
                                dbWithRdiIn = 0.0;
                                iRadflg = 0;
                            }
                            dbWithRdiOut = pSpiralEntity.RadiusOut;
                            // If neither radius is infinite, iRadflg stays 0 and the out radius
                            // sets the ramp height. If both are infinite, the out-end check runs
                            // last, so iRadflg ends as 1.
                            if (double.IsInfinity(dbWithRdiOut))
                            {
                                dbWithRdiOut = 0.0;
                                iRadflg = 1;
                            }
                            mrotats = pSpiralEntity.Direction;

                            dbStationMin = pSpiralEntity.StartingStation;
                            dbStationMax = pSpiralEntity.EndingStation;
                            // With iRadflg 0, the spiral ramps from the centre line at its start
                            // to the out-radius offset at its end. With iRadflg 1, it ramps from
                            // the in-radius offset at its start down to the centre line at its
                            // end. A left direction puts the offset below the line.
                            if (iRadflg == 0)
                            {
                                // Example: with rate 5, a right-turning spiral whose out radius is
                                // 400 gets rc 400 and climbs 12.5 above the centre line. A left
                                // turn makes rc -400, and the ramp drops 12.5 below it.
                                if (mrotats == AeccAlignmentSpiralDirectionType.aeccAlignmentSpiralDirectionLeft)
                                    rc = -1.0 * dbWithRdiOut;
                                else
                                    rc = dbWithRdiOut;
                            }
                            else
                            {
                                if (mrotats == AeccAlignmentSpiralDirectionType.aeccAlignmentSpiralDirectionLeft)
                                    rc = -1.0 * dbWithRdiIn;
                                else
                                    rc = dbWithRdiIn;

                            }
                            //确定绘制1M横线端点

                            bool adddownlineflag2 = false;
                            // These are the same three visibility cases as for the arc. In each
                            // one the ramp heights are set here, and a clipped end takes the share
                            // of the offset that belongs to the visible fraction.
                            if (dbStationMin >= dbStationStart && dbStationMin < dbStationEnd)
                            {
                                ptStartStation = new AcGeo.Point3d(dbStationMin - dbStationStart + varOriginBand.X, ptStartStation.Y, ptStartStation.Z);
                                if (dbStationMax >= dbStationStart && dbStationMax <= dbStationEnd)
                                {
                                    ptEndStation = new AcGeo.Point3d(ptStartStation.X + dbStationMax - dbStationMin, ptEndStation.Y, ptEndStation.Z);
                                    // With the whole spiral visible, one end sits on the centre
                                    // line and the other at the full offset, chosen by iRadflg.
                                    if (iRadflg == 0)
                                    {
                                        ptStartStation = new AcGeo.Point3d(ptStartStation.X, dbBandinitHeight / 2 + varOriginBand.Y, ptStartStation.Z);
                                        ptEndStation = new AcGeo.Point3d(ptEndStation.X, dbBandinitHeight / 2 + 1000.0 * rate / rc + varOriginBand.Y, ptEndStation.Z);
                                    }
                                    else
                                    {
                                        ptEndStation = new AcGeo.Point3d(ptEndStation.X, dbBandinitHeight / 2 + varOriginBand.Y, ptEndStation.Z);
                                        ptStartStation = new AcGeo.Point3d(ptStartStation.X, dbBandinitHeight / 2 + 1000.0 * rate / rc + varOriginBand.Y, ptStartStation.Z);
                                    }
                                }
                                else
                                {
                                    ptEndStation = new AcGeo.Point3d(ptStartStation.X + dbStationEnd - dbStationMin, ptEndStation.Y, ptEndStation.Z);
                                    if (iRadflg == 0)
                                    {
                                        ptStartStation = new AcGeo.Point3d(ptStartStation.X, dbBandinitHeight / 2 + varOriginBand.Y, ptStartStation.Z);
                                        // A spiral clipped at dbStationEnd gets its end offset
                                        // scaled by the visible fraction. Example: a 100-long
                                        // spiral with 60 visible uses 0.6 of the 1000 * rate / rc term.
                                        ptEndStation = new AcGeo.Point3d(ptEndStation.X, dbBandinitHeight / 2 + 1000.0 * rate / rc * (dbStationEnd - dbStationMin) / (dbStationMax - dbStationMin) + varOriginBand.Y, ptEndStation.Z);
                                    }
                                    else
                                    {
                                        // For iRadflg 1 the clipped end is scaled by the part of
                                        // the spiral still to go, (dbStationMax - dbStationEnd) /
                                        // length. Example: a 100-long spiral cut 60 after its
                                        // start keeps 0.4 of the offset at the view end.
                                        ptEndStation = new AcGeo.Point3d(ptEndStation.X, dbBandinitHeight / 2 + 1000.0 * rate / rc * (dbStationMax - dbStationEnd) / (dbStationMax - dbStationMin) + varOriginBand.Y, ptEndStation.Z);
                                        ptStartStation = new AcGeo.Point3d(ptStartStation.X, dbBandinitHeight / 2 + 1000.0 * rate / rc + varOriginBand.Y, ptStartStation.Z);
                                    }
                                }
                                adddownlineflag2 = true;
                                // The start marker is considered only in this first case, since
                                // only here is the spiral's start on screen.
                                int iBeforeEntityId = 0;
                                iBeforeEntityId = pSpiralEntity.EntityBefore;
                                pPreEntity = null;
                                if (iBeforeEntityId > 0)
                                {
                                    pPreEntity = oAlignEnts.EntityAtId(iBeforeEntityId);
                                }
                                if (pPreEntity != null)
                                {
                                    AeccAlignmentEntityType nowType = pPreEntity.Type;
                                    // flgn keeps 0 for an arc or any type not named below. The arc
                                    // is then excluded by type, so other unnamed types still get a
                                    // marker.
                                    int flgn = 0;


                                    // A start marker is drawn after a tangent or another spiral,
                                    // but never after an arc, because the arc already drew one at
                                    // its end. HatchType becomes 1 only after a spiral group.
                                    if (nowType == AeccAlignmentEntityType.aeccTangent ||
                                        nowType == AeccAlignmentEntityType.aeccSpiral)
                                    {
                                        flgn = 0;
                                    }
                                    else if (nowType == AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup)
                                    {
                                        flgn = 1;
                                    }

                                    // Because the test requires flgn 0, no start marker is drawn
                                    // after a spiral group either. So whenever this marker is
                                    // drawn, its HatchType is 0.
                                    if (flgn == 0 && nowType != AeccAlignmentEntityType.aeccArc)
                                    {
                                        gphm = new AeccCustomDraw.Logic.CGPCirLineHM();
                                        gphm.LayerName = strLayerName;
                                        gphm.Color = (ushort)iColor;
                                        sourcestr = acrxEntryPoint.sokudenview(acrxEntryPoint.getAheadSta(dbStationMin, ref oSE));
                                        gphm.TextString = sourcestr;
                                        gphm.Radius = dbBandinitHeight * 1.5 / 20.0;
                                        gphm.HatchType = (Int64)flgn;
                                        gphm.LineLength = dbBandinitHeight / 2;
                                        gphm.TextHeight = acrxEntryPoint.bandtxtheight;

                                        gphm.Outpos = new AcGeo.Point3d(dbStationMin - dbStationStart + varOriginBand.X, dbBandinitHeight / 2 + varOriginBand.Y, 0.0);
                                        gphm.BlockTableRecord = new AcDb.BlockTableRecord();
                                        gphm.Create(wd);
                                    }
                                }
                            }
                            else if (dbStationMax > dbStationStart && dbStationMax < dbStationEnd)
                            {
                                // The spiral began before the view. Its start is clipped to the
                                // origin X, and its height there is interpolated from the part
                                // already passed.
                                adddownlineflag2 = true;
                                ptStartStation = new AcGeo.Point3d(varOriginBand.X, ptStartStation.Y, ptStartStation.Z);
                                ptEndStation = new AcGeo.Point3d(ptStartStation.X + dbStationMax - dbStationStart, ptEndStation.Y, ptEndStation.Z);
                                if (iRadflg == 0)
                                {
                                    // Example for iRadflg 0: a spiral from 80 to 180 seen from 100
                                    // starts at 0.2 of the full offset, since (100 - 80) / 100 =
                                    // 0.2. It reaches the full offset at its end.
                                    ptStartStation = new AcGeo.Point3d(ptStartStation.X, dbBandinitHeight / 2 + 1000.0 * rate / rc * (dbStationStart - dbStationMin) / (dbStationMax - dbStationMin) + varOriginBand.Y, ptStartStation.Z);
                                    ptEndStation = new AcGeo.Point3d(ptEndStation.X, dbBandinitHeight / 2 + 1000.0 * rate / rc + varOriginBand.Y, ptEndStation.Z);
                                }
                                else
                                {
                                    ptEndStation = new AcGeo.Point3d(ptEndStation.X, dbBandinitHeight / 2 + varOriginBand.Y, ptEndStation.Z);
                                    // Example for iRadflg 1, with the same spiral and view start:
                                    // (180 - 100) / 100 = 0.8. So the ramp begins at 0.8 of the
                                    // in-radius offset and ends on the centre line.
                                    ptStartStation = new AcGeo.Point3d(ptStartStation.X, dbBandinitHeight / 2 + 1000.0 * rate / rc * (dbStationMax - dbStationStart) / (dbStationMax - dbStationMin) + varOriginBand.Y, ptStartStation.Z);
                                }
                            }

                            else if (dbStationStart > dbStationMin && dbStationStart < dbStationMax)
                            {
                                // The view lies inside the spiral, so both ends are interpolated.
                                // Example: a spiral from 80 to 180 seen from 100 to 150 with
                                // iRadflg 0 runs from 0.2 to 0.7 of the offset. No marker test
                                // below passes in this case.
                                adddownlineflag2 = true;
                                ptStartStation = new AcGeo.Point3d(varOriginBand.X, ptStartStation.Y, ptStartStation.Z);
                                ptEndStation = new AcGeo.Point3d(ptStartStation.X + dbStationEnd - dbStationStart, ptEndStation.Y, ptEndStation.Z);
                                if (iRadflg == 0)
                                {
                                    ptStartStation = new AcGeo.Point3d(ptStartStation.X, dbBandinitHeight / 2 + 1000.0 * rate / rc * (dbStationStart - dbStationMin) / (dbStationMax - dbStationMin) + varOriginBand.Y, ptStartStation.Z);
                                    ptEndStation = new AcGeo.Point3d(ptEndStation.X, dbBandinitHeight / 2 + 1000.0 * rate / rc * (dbStationEnd - dbStationMin) / (dbStationMax - dbStationMin) + varOriginBand.Y, ptEndStation.Z);
                                }
                                else
                                {
                                    ptEndStation = new AcGeo.Point3d(ptEndStation.X, dbBandinitHeight / 2 + 1000.0 * rate / rc * (dbStationMax - dbStationEnd) / (dbStationMax - dbStationMin) + varOriginBand.Y, ptEndStation.Z);
                                    ptStartStation = new AcGeo.Point3d(ptStartStation.X, dbBandinitHeight / 2 + 1000.0 * rate / rc * (dbStationMax - dbStationStart) / (dbStationMax - dbStationMin) + varOriginBand.Y, ptStartStation.Z);
                                }
                            }
                            else
                            {
                                adddownlineflag2 = false;
                            }

                            // An end marker is drawn unless an arc follows. When the spiral is the
                            // last entity (no valid next id), a marker is still drawn if the
                            // spiral ends at the centre line (iRadflg 1).
                            if (dbStationMax >= dbStationStart && dbStationMax <= dbStationEnd)
                            {
                                int iAfterEntityId = 0;
                                // The next entity is accepted only with an id between 1 and the
                                // entity count. Any other id leaves pPreEntity null and sends the
                                // code to the else branch below.
                                iAfterEntityId = pSpiralEntity.EntityAfter;
                                pPreEntity = null;
                                if (iAfterEntityId > 0 && iAfterEntityId <= nCount2)
                                {
                                    pPreEntity = oAlignEnts.EntityAtId(iAfterEntityId);
                                }
                                if (pPreEntity != null)
                                {
                                    AeccAlignmentEntityType nType = pPreEntity.Type;
                                    int tpflags = 0;
                                    // A following tangent or spiral gives 2, and a group gives 1.
                                    // An arc or any other type leaves 0, and only the arc is then
                                    // kept from drawing.
                                    if (nType == AeccAlignmentEntityType.aeccTangent ||
                                        nType == AeccAlignmentEntityType.aeccSpiral)
                                        tpflags = 2;
                                    else if (nType == AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup)
                                        tpflags = 1;
                                    if (nType != AeccAlignmentEntityType.aeccArc)
                                    {
                                        gphm = new AeccCustomDraw.Logic.CGPCirLineHM();
                                        gphm.LayerName = strLayerName;
                                        gphm.Color = (ushort)iColor;
                                        sourcestr = acrxEntryPoint.sokudenview(acrxEntryPoint.getAheadSta(dbStationMax, ref oSE));
                                        gphm.TextString = sourcestr;
                                        gphm.Radius = dbBandinitHeight * 1.5 / 20.0;
                                        gphm.HatchType = (Int64)tpflags;
                                        gphm.LineLength = dbBandinitHeight / 2;
                                        gphm.TextHeight = acrxEntryPoint.bandtxtheight;

                                        gphm.Outpos = new AcGeo.Point3d(dbStationMax - dbStationStart + varOriginBand.X, dbBandinitHeight / 2 + varOriginBand.Y, 0.0);
                                        gphm.BlockTableRecord = new AcDb.BlockTableRecord();
                                        gphm.Create(wd);
                                    }
                                }
                                else
                                {
                                    // HatchType is fixed at 2 here, the same value used when a
                                    // tangent or spiral follows.
                                    if (iRadflg != 0)
                                    {
                                        gphm = new AeccCustomDraw.Logic.CGPCirLineHM();
                                        gphm.LayerName = strLayerName;
                                        gphm.Color = (ushort)iColor;
                                        sourcestr = acrxEntryPoint.sokudenview(acrxEntryPoint.getAheadSta(dbStationMax, ref oSE));
                                        gphm.TextString = sourcestr;
                                        gphm.Radius = dbBandinitHeight * 1.5 / 20.0;
                                        gphm.HatchType = (Int64)2;
                                        gphm.LineLength = dbBandinitHeight / 2;
                                        gphm.TextHeight = acrxEntryPoint.bandtxtheight;

                                        gphm.Outpos = new AcGeo.Point3d(dbStationMax - dbStationStart + varOriginBand.X, dbBandinitHeight / 2 + varOriginBand.Y, 0.0);
                                        gphm.BlockTableRecord = new AcDb.BlockTableRecord();
                                        gphm.Create(wd);
                                    }
                                }
                            }
                            if (adddownlineflag2)
                            {
                                // These lookups serve only the centre-line pullbacks. The sloped
                                // ramp always keeps its full visible ends.
                                int iPreEntityId = 0;
                                iPreEntityId = pSpiralEntity.EntityBefore;
                                int iNxtEntityId = 0;
                                iNxtEntityId = pSpiralEntity.EntityAfter;
                                pPreEntity = null;
                                pNxtEntity = null;
                                if (iPreEntityId > 0)
                                    pPreEntity = oAlignEnts.EntityAtId(iPreEntityId);
                                if (iNxtEntityId <= nCount2 && iNxtEntityId > 0)
                                    pNxtEntity = oAlignEnts.EntityAtId(iNxtEntityId);

                                // This is the centre-line reference for the spiral. It is pulled
                                // back only next to spirals or spiral groups, because those are
                                // the neighbours that draw a marker at the shared station here.
                                ptTopTextMid = new AcGeo.Point3d(ptStartStation.X, dbBandinitHeight / 2 + varOriginBand.Y, ptTopTextMid.Z);
                                ptTopTextMid2 = new AcGeo.Point3d(ptEndStation.X, dbBandinitHeight / 2 + varOriginBand.Y, ptTopTextMid2.Z);

                                if (pPreEntity != null)
                                {
                                    AeccAlignmentEntityType nowType = pPreEntity.Type;
                                    if (
                                        nowType == AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup ||
                                        nowType == AeccAlignmentEntityType.aeccSpiral
                                    )
                                    {
                                        if (dbStationMin >= dbStationStart && dbStationMin <= dbStationEnd)
                                        {
                                            // Example with height 50: after another spiral, the
                                            // reference line starts 3.75 to the right of this
                                            // spiral's start.
                                            ptTopTextMid = new AcGeo.Point3d(ptTopTextMid.X + dbBandinitHeight * 1.5 / 20, ptTopTextMid.Y, ptTopTextMid.Z);
                                        }
                                    }
                                }
                                if (pNxtEntity != null)
                                {
                                    AeccAlignmentEntityType nowType = pNxtEntity.Type;
                                    if (
                                        nowType == AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup ||
                                        nowType == AeccAlignmentEntityType.aeccSpiral
                                        )
                                    {
                                        if (dbStationMax >= dbStationStart && dbStationMin <= dbStationEnd)
                                        {
                                            ptTopTextMid2 = new AcGeo.Point3d(ptTopTextMid2.X - dbBandinitHeight * 1.5 / 20, ptTopTextMid2.Y, ptTopTextMid2.Z);
                                        }
                                    }
                                }

                                // The centre-line reference is drawn before the ramp. Both use the
                                // same layer and colour.
                                AcDb.Line pLine = new AcDb.Line(ptTopTextMid, ptTopTextMid2);
                                pLine.Layer = strLayerName;
                                pLine.ColorIndex = (int)iColor;
                                wd.Geometry.Draw(pLine);


                                // This sloped line is the spiral's curvature ramp between the two
                                // heights set above.
                                AcDb.Line pLine2 = new AcDb.Line(ptStartStation, ptEndStation);
                                pLine2.Layer = strLayerName;
                                pLine2.ColorIndex = (int)iColor;
                                wd.Geometry.Draw(pLine2);

                                //mText
                                AeccCustomDraw.Logic.CMText mText = new AeccCustomDraw.Logic.CMText();
                                mText.LayerName = strLayerName;
                                mText.Color = (ushort)iColor;
                                mText.Align = 8;
                                // A is shown as an absolute value with three decimals, so -60.5
                                // prints as A=60.500. ToString uses the current culture's decimal
                                // separator.
                                sourcestr = string.Format("A={0}", Math.Abs(dbABZZ).ToString("F3"));
                                mText.TextString = sourcestr;
                                // Labels are rotated to the ramp's slope in degrees. This assumes
                                // the visible span has nonzero width.
                                mText.Angle = 180.0 * Math.Atan((ptEndStation.Y - ptStartStation.Y) / (ptEndStation.X - ptStartStation.X)) / Math.PI;
                                mText.TextHeight = acrxEntryPoint.bandtxtheight;

                                // The label anchor starts at the midpoint of the ramp and is then
                                // moved off it along the normal.
                                ptBottomTextMid = new AcGeo.Point3d((ptStartStation.X + ptEndStation.X) / 2, (ptEndStation.Y + ptStartStation.Y) / 2, ptBottomTextMid.Z);
                                // dy is the ramp's slope in drawing units. It is the tangent of
                                // the label angle computed above, which keeps the offset
                                // perpendicular to the text.
                                double dy = (ptEndStation.Y - ptStartStation.Y) / (ptEndStation.X - ptStartStation.X);

                                // The label moves 0.1 text height along the unit normal (-dy, 1) /
                                // sqrt(1 + dy^2). Example: dy 0.75 gives sqrt 1.25, a shift of
                                // (-0.06, +0.08) text heights for A, and the opposite shift for L.
                                AcGeo.Point3d mOutPoint = new AcGeo.Point3d(ptBottomTextMid.X - acrxEntryPoint.bandtxtheight * 0.1 * dy / Math.Sqrt(1 + dy * dy),
                                    ptBottomTextMid.Y + acrxEntryPoint.bandtxtheight * 0.1 / Math.Sqrt(1 + dy * dy), ptBottomTextMid.Z);

                                mText.Location = mOutPoint;
                                mText.Create(wd);

                                //线形
                                AeccCustomDraw.Logic.CMText mText2 = new AeccCustomDraw.Logic.CMText();
                                mText2.LayerName = strLayerName;
                                mText2.Color = (ushort)iColor;
                                // L uses the same angle as A, so both labels run parallel to the
                                // ramp.
                                mText2.Angle = 180.0 * Math.Atan((ptEndStation.Y - ptStartStation.Y) / (ptEndStation.X - ptStartStation.X)) / Math.PI;
                                mText2.Align = 2;
                                // The L value is the full spiral length from the entity, not the
                                // visible part.
                                sourcestr = string.Format("L={0}", dbSpiralOut.ToString("F3"));
                                mText2.TextString = sourcestr;
                                mText2.TextHeight = acrxEntryPoint.bandtxtheight;

                                // The shift has the opposite sign to the A label's, which puts L
                                // on the other side of the ramp at the same distance.
                                mOutPoint = new AcGeo.Point3d(ptBottomTextMid.X + acrxEntryPoint.bandtxtheight * 0.1 * dy / Math.Sqrt(1 + dy * dy),
                                  ptBottomTextMid.Y - acrxEntryPoint.bandtxtheight * 0.1 / Math.Sqrt(1 + dy * dy), ptBottomTextMid.Z);

                                mText2.Location = mOutPoint;
                                mText2.Create(wd);
                            }
                        }
                        break;

                    // A spiral-curve-spiral group is drawn in three parts: the in-spiral ramp
                    // (lpFlg1), the arc at constant offset (lpFlg2), and the out-spiral ramp
                    // (lpFlg3).
                    case AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup:
                        IAeccAlignmentSCSGroup pSCS2 = pntDAILK as IAeccAlignmentSCSGroup;
                        // A failed cast skips the whole group.
                        if (pSCS2 != null)
                        {
                            IAeccAlignmentArc pCurArc2;
                            IAeccAlignmentSpiral pSpiralIn2;
                            IAeccAlignmentSpiral pSpiralOut2;
                            pSpiralIn2 = pSCS2.SpiralIn;
                            pCurArc2 = pSCS2.Arc;
                            pSpiralOut2 = pSCS2.SpiralOut;
                            // If any of the three parts is missing, nothing is drawn for this
                            // group, not even its markers.
                            if (pSpiralIn2 != null && pSpiralOut2 != null && pCurArc2 != null)
                            {
                                double dbRadius2 = 0.0;
                                // dbRadius2 drives all three parts. 1000 * rate / dbRadius2 is the
                                // full offset of the arc, and the two spirals ramp between it and
                                // the centre line.
                                dbRadius2 = pCurArc2.Radius;
                                bool lpFlg1, lpFlg2, lpFlg3;
                                // All three flags start true. Each is cleared only when its part
                                // has nothing visible, and then that part's lines and labels are
                                // skipped.
                                lpFlg1 = true;
                                lpFlg2 = true;
                                lpFlg3 = true;
                                double dStartStation = 0.0;
                                double dEndStation = 0.0;
                                // Until the spiral lengths are checked, both arc limits equal the
                                // group limits. That is the layout of a group whose spirals have
                                // zero length.
                                dStartStation = pSCS2.StartingStation;
                                dEndStation = pSCS2.EndingStation;
                                double dbLfen = 0.0;
                                double dbRirn = 0.0;
                                dbLfen = pSpiralIn2.Length;
                                dbRirn = pSpiralOut2.Length;
                                // dStartStation and dEndStation mark where the arc starts and
                                // ends. They move inward only when the spiral on that side has
                                // length. The side of the centre line comes from the in-spiral's
                                // direction, and only when that spiral has length.
                                if (dbLfen > 0.0)
                                {
                                    dStartStation = pSpiralIn2.EndingStation;
                                    //如果圆曲线的方位角是左方向
                                    if (pSpiralIn2.Direction == AeccAlignmentSpiralDirectionType.aeccAlignmentSpiralDirectionLeft)
                                    {
                                        dbRadius2 = dbRadius2 * -1;
                                    }
                                }
                                if (dbRirn > 0.0)
                                {
                                    dEndStation = pSpiralOut2.StartingStation;
                                }
                                //开始桩号
                                double dbStationMin2 = 0.0;
                                double dbStationMax2 = 0.0;
                                // dbStationMin2 and dbStationMax2 keep the group's own limits,
                                // while dStartStation and dEndStation may move inward to the arc's
                                // limits.
                                dbStationMin2 = pSCS2.StartingStation;
                                dbStationMax2 = pSCS2.EndingStation;
                                //确定绘制1M横线的端点
                                if (dbStationMin2 >= dbStationStart && dbStationMin2 < dbStationEnd)
                                {
                                    // The group's previous entity is taken from the in-spiral's
                                    // EntityBefore rather than from the group itself.
                                    int iPreEntityId = 0;
                                    iPreEntityId = pSpiralIn2.EntityBefore;
                                    pPreEntity = null;
                                    if (iPreEntityId > 0)
                                    {
                                        pPreEntity = oAlignEnts.EntityAtId(iPreEntityId);
                                    }
                                    if (pPreEntity != null)
                                    {
                                        AeccAlignmentEntityType nType = pPreEntity.Type;
                                        int tpflags = 0;
                                        // tpflags stays 0 for a spiral or any type not named here.
                                        // Unlike the arc case, a spiral before the group therefore
                                        // does get a start marker.
                                        if (nType == AeccAlignmentEntityType.aeccTangent)
                                            tpflags = 0;
                                        else if (nType == AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup ||
                                            nType == AeccAlignmentEntityType.aeccArc)
                                            tpflags = 1;
                                        // A group start marker is drawn only after a tangent.
                                        // After a curve, that curve's end marker stands at this
                                        // station.
                                        if (tpflags == 0)
                                        {
                                            gphm = new AeccCustomDraw.Logic.CGPCirLineHM();
                                            gphm.LayerName = strLayerName;
                                            gphm.Color = (ushort)iColor;
                                            sourcestr = acrxEntryPoint.sokudenview(acrxEntryPoint.getAheadSta(dbStationMin2, ref oSE));
                                            gphm.TextString = sourcestr;
                                            gphm.Radius = dbBandinitHeight * 1.5 / 20.0;
                                            gphm.HatchType = (Int64)tpflags;
                                            gphm.LineLength = dbBandinitHeight / 2;
                                            gphm.TextHeight = acrxEntryPoint.bandtxtheight;

                                            gphm.Outpos = new AcGeo.Point3d(dbStationMin2 - dbStationStart + varOriginBand.X, dbBandinitHeight / 2 + varOriginBand.Y, 0.0);
                                            gphm.BlockTableRecord = new AcDb.BlockTableRecord();
                                            gphm.Create(wd);
                                        }
                                    }
                                    // The in-spiral ramp begins on the centre line at the group
                                    // start, which is visible in this branch.
                                    ptStartStation = new AcGeo.Point3d(dbStationMin2 - dbStationStart + varOriginBand.X, dbBandinitHeight / 2 + varOriginBand.Y, 0.0);
                                    if (dStartStation >= dbStationStart && dStartStation < dbStationEnd)
                                    {
                                        // Example: with rate 5 and dbRadius2 -250, the ramp ends
                                        // 20 below the centre line at the arc start's X.
                                        ptEndStation = new AcGeo.Point3d(dStartStation - dbStationStart + varOriginBand.X, dbBandinitHeight / 2 + 1000.0 * rate / dbRadius2 + varOriginBand.Y, ptEndStation.Z);
                                    }
                                    else
                                    {
                                        ptEndStation = new AcGeo.Point3d(dbStationEnd - dbStationStart + varOriginBand.X, ptEndStation.Y, ptEndStation.Z);
                                        // A zero-length in-spiral would divide by zero, so the
                                        // full offset is used directly. Otherwise the clipped end
                                        // height is the offset times (visible length / spiral
                                        // length).
                                        if (dStartStation - dbStationMin2 == 0)
                                            ptEndStation = new AcGeo.Point3d(ptEndStation.X, dbBandinitHeight / 2 + 1000.0 * rate / dbRadius2 + varOriginBand.Y, ptEndStation.Z);
                                        else
                                            ptEndStation = new AcGeo.Point3d(ptEndStation.X, dbBandinitHeight / 2 + (dbStationEnd - dbStationMin2) * (1000.0 * rate / dbRadius2) / (dStartStation - dbStationMin2) + varOriginBand.Y, ptEndStation.Z);
                                    }
                                }
                                else
                                {
                                    //开始桩号
                                    double ts = 0;
                                    // ts is the arc's own starting station. It serves as the upper
                                    // limit for a view that begins inside the in-spiral.
                                    ts = pCurArc2.StartingStation;
                                    // The group starts before the view. If the arc start is
                                    // visible, the ramp runs from the interpolated height at the
                                    // origin up to the full offset. If the view lies inside the
                                    // in-spiral, both ends are interpolated.
                                    if (dStartStation > dbStationStart && dStartStation < dbStationEnd)
                                    {
                                        if (dStartStation - dbStationMin2 == 0)
                                            ptStartStation = new AcGeo.Point3d(ptStartStation.X, dbBandinitHeight / 2 + 1000.0 * rate / dbRadius2 + varOriginBand.Y, ptStartStation.Z);
                                        else
                                            ptStartStation = new AcGeo.Point3d(ptStartStation.X, dbBandinitHeight / 2 + (dbStationStart - dbStationMin2) * (1000.0 * rate / dbRadius2) / (dStartStation - dbStationMin2) + varOriginBand.Y, ptStartStation.Z);
                                        // X is replaced only after Y is computed, so the ramp
                                        // starts at the origin X with the interpolated height.
                                        ptStartStation = new AcGeo.Point3d(varOriginBand.X, ptStartStation.Y, 0);
                                        // The ramp ends at the full offset at the arc start, which
                                        // lies inside the view here.
                                        ptEndStation = new AcGeo.Point3d(dStartStation - dbStationStart + varOriginBand.X, dbBandinitHeight / 2 + 1000.0 * rate / dbRadius2 + varOriginBand.Y, 0.0);
                                    }
                                    else if (dbStationStart > dbStationMin2 && dbStationStart < ts)
                                    {
                                        // A zero-length in-spiral puts both ends at the full
                                        // offset, so the ramp is drawn flat.
                                        if (dStartStation - dbStationMin2 == 0)
                                        {
                                            ptStartStation = new AcGeo.Point3d(ptStartStation.X, dbBandinitHeight / 2 + 1000.0 * rate / dbRadius2 + varOriginBand.Y, ptStartStation.Z);
                                            ptEndStation = new AcGeo.Point3d(ptEndStation.X, dbBandinitHeight / 2 + 1000.0 * rate / dbRadius2 + varOriginBand.Y, ptEndStation.Z);
                                        }
                                        else
                                        {
                                            // Example: a group from 80 whose arc starts at 130,
                                            // viewed from 100 to 120, runs from 0.4 to 0.8 of the
                                            // full offset. That is (100 - 80) / 50 = 0.4 and (120
                                            // - 80) / 50 = 0.8.
                                            ptStartStation = new AcGeo.Point3d(ptStartStation.X, dbBandinitHeight / 2 + (dbStationStart - dbStationMin2) * (1000.0 * rate / dbRadius2) / (dStartStation - dbStationMin2) + varOriginBand.Y, ptStartStation.Z);
                                            ptEndStation = new AcGeo.Point3d(ptEndStation.X, dbBandinitHeight / 2 + (dbStationEnd - dbStationMin2) * (1000.0 * rate / dbRadius2) / (dStartStation - dbStationMin2) + varOriginBand.Y, ptEndStation.Z);

                                        }
                                        ptStartStation = new AcGeo.Point3d(varOriginBand.X, ptStartStation.Y, 0);
                                        // The end X is the view end, so this ramp spans the whole
                                        // band width.
                                        ptEndStation = new AcGeo.Point3d(dbStationEnd - dbStationStart + varOriginBand.X, ptEndStation.Y, 0.0);
                                    }
                                    else
                                    {
                                        // lpFlg1 false skips the in-spiral ramp, its centre-line
                                        // piece and its labels. The arc and out-spiral parts are
                                        // still considered.
                                        lpFlg1 = false;
                                    }

                                }
                                if (lpFlg1)
                                {
                                    // The ramp is drawn first. The centre-line piece below reuses
                                    // its two X values at the level of the centre line.
                                    AcDb.Line pLine = new AcDb.Line(ptStartStation, ptEndStation);
                                    pLine.Layer = strLayerName;
                                    pLine.ColorIndex = (int)iColor;
                                    wd.Geometry.Draw(pLine);
                                    ptTopTextMid = new AcGeo.Point3d(ptStartStation.X, dbBandinitHeight / 2 + varOriginBand.Y, ptTopTextMid.Z);
                                    ptTopTextMid2 = new AcGeo.Point3d(ptEndStation.X, ptTopTextMid.Y, ptTopTextMid2.Z);
                                    if (dbStationMin2 >= dbStationStart && dbStationMin2 <= dbStationEnd)
                                    {
                                        // The centre-line part is pulled back at the group start
                                        // only. The arc part continues from its far end.
                                        ptTopTextMid = new AcGeo.Point3d(ptTopTextMid.X + dbBandinitHeight * 1.5 / 20.0, ptTopTextMid.Y, ptTopTextMid.Z);
                                    }

                                    AcDb.Line pLine2 = new AcDb.Line(ptTopTextMid, ptTopTextMid2);
                                    pLine2.Layer = strLayerName;
                                    pLine2.ColorIndex = (int)iColor;
                                    wd.Geometry.Draw(pLine2);
                                    double dbIn = 0.0;
                                    dbIn = pSpiralIn2.Length;
                                    // A and L labels appear only for an in-spiral with length.
                                    // With zero length the ramp is a vertical line at the group
                                    // start, joining the centre line to the offset. Skipping the
                                    // labels also keeps a zero-width ramp out of the slope
                                    // division.
                                    if (dbIn > 0.0)
                                    {
                                        AeccCustomDraw.Logic.CMText mText = new AeccCustomDraw.Logic.CMText();
                                        mText.LayerName = strLayerName;
                                        mText.Color = (ushort)iColor;
                                        mText.Angle = 180.0 * Math.Atan((ptEndStation.Y - ptStartStation.Y) / (ptEndStation.X - ptStartStation.X)) / Math.PI;
                                        mText.Align = 8;
                                        double dAA = 0.0;
                                        dAA = pSpiralIn2.A;
                                        // Unlike the standalone spiral label, A is shown as read,
                                        // without Math.Abs.
                                        sourcestr = string.Format("A={0}", dAA.ToString("F3"));
                                        mText.TextString = sourcestr;
                                        mText.TextHeight = acrxEntryPoint.bandtxtheight;
                                        ptBottomTextMid = new AcGeo.Point3d((ptStartStation.X + ptEndStation.X) / 2, (ptEndStation.Y + ptStartStation.Y) / 2, ptBottomTextMid.Z);
                                        double dy = (ptEndStation.Y - ptStartStation.Y) / (ptEndStation.X - ptStartStation.X);
                                        AcGeo.Point3d varPt = new AcGeo.Point3d(ptBottomTextMid.X - acrxEntryPoint.bandtxtheight * 0.1 * dy / Math.Sqrt(1 + dy * dy),
                                            ptBottomTextMid.Y + acrxEntryPoint.bandtxtheight * 0.1 / Math.Sqrt(1 + dy * dy), ptBottomTextMid.Z);
                                        mText.Location = varPt;
                                        mText.Create(wd);

                                        AeccCustomDraw.Logic.CMText mText2 = new AeccCustomDraw.Logic.CMText();
                                        mText2.LayerName = strLayerName;
                                        mText2.Color = (ushort)iColor;
                                        mText2.Align = 2;
                                        mText2.Angle = 180.0 * Math.Atan((ptEndStation.Y - ptStartStation.Y) / (ptEndStation.X - ptStartStation.X)) / Math.PI;
                                        sourcestr = string.Format("L={0}", dbIn.ToString("F3"));
                                        mText2.TextString = sourcestr;
                                        mText2.TextHeight = acrxEntryPoint.bandtxtheight;
                                        varPt = new AcGeo.Point3d(ptBottomTextMid.X + acrxEntryPoint.bandtxtheight * 0.1 * dy / Math.Sqrt(1 + dy * dy),
                                          ptBottomTextMid.Y - acrxEntryPoint.bandtxtheight * 0.1 / Math.Sqrt(1 + dy * dy), ptBottomTextMid.Z);
                                        mText2.Location = varPt;
                                        mText2.Create(wd);
                                    }
                                }
                                // The arc part uses the same three visibility cases as a plain
                                // arc, with both ends at the full offset.
                                if (dStartStation >= dbStationStart && dStartStation < dbStationEnd)
                                {
                                    ptStartStation = new AcGeo.Point3d(dStartStation - dbStationStart + varOriginBand.X, dbBandinitHeight / 2 + 1000.0 * rate / dbRadius2 + varOriginBand.Y, 0);
                                    if (dEndStation >= dbStationStart && dEndStation < dbStationEnd)
                                    {
                                        ptEndStation = new AcGeo.Point3d(dEndStation - dbStationStart + varOriginBand.X, dbBandinitHeight / 2 + 1000.0 * rate / dbRadius2 + varOriginBand.Y, ptEndStation.Z);
                                    }
                                    else
                                    {
                                        // An arc running past the view end is clipped to
                                        // dbStationEnd at constant height.
                                        ptEndStation = new AcGeo.Point3d(dbStationEnd - dbStationStart + varOriginBand.X, dbBandinitHeight / 2 + 1000.0 * rate / dbRadius2 + varOriginBand.Y, ptEndStation.Z);
                                    }
                                }
                                else if (dEndStation > dbStationStart && dEndStation < dbStationEnd)
                                {
                                    // The arc began before the view, so the offset line starts at
                                    // the origin X and stops at the arc end.
                                    ptStartStation = new AcGeo.Point3d(varOriginBand.X, dbBandinitHeight / 2 + 1000.0 * rate / dbRadius2 + varOriginBand.Y, 0);
                                    ptEndStation = new AcGeo.Point3d(dEndStation - dbStationStart + varOriginBand.X, dbBandinitHeight / 2 + 1000.0 * rate / dbRadius2 + varOriginBand.Y, 0);
                                }
                                else if (dbStationStart > dStartStation && dbStationStart < dEndStation)
                                {
                                    // The view lies inside the arc, so the offset line spans the
                                    // whole band width.
                                    ptStartStation = new AcGeo.Point3d(varOriginBand.X, dbBandinitHeight / 2 + 1000.0 * rate / dbRadius2 + varOriginBand.Y, 0);
                                    ptEndStation = new AcGeo.Point3d(dbStationEnd - dbStationStart + varOriginBand.X, dbBandinitHeight / 2 + 1000.0 * rate / dbRadius2 + varOriginBand.Y, 0);
                                }
                                else
                                {
                                    // lpFlg2 false skips the arc's offset line, its centre-line
                                    // piece, and its R and L labels.
                                    lpFlg2 = false;
                                }
                                if (lpFlg2)
                                {
                                    AcDb.Line pLine = new AcDb.Line(ptStartStation, ptEndStation);
                                    pLine.Layer = strLayerName;
                                    pLine.ColorIndex = (int)iColor;
                                    wd.Geometry.Draw(pLine);
                                    ptTopTextMid = new AcGeo.Point3d(ptStartStation.X, dbBandinitHeight / 2 + varOriginBand.Y, ptTopTextMid.Z);
                                    ptTopTextMid2 = new AcGeo.Point3d(ptEndStation.X, ptTopTextMid.Y, ptTopTextMid2.Z);
                                    // Next to a zero-length spiral, the arc meets the junction
                                    // marker directly, so the centre line is pulled back. It is
                                    // also pulled back when the spiral is shorter than the marker
                                    // radius, since the marker would still overlap.
                                    if (dStartStation == dbStationMin2)
                                    {
                                        if (dStartStation >= dbStationStart && dStartStation <= dbStationEnd)
                                        {
                                            ptTopTextMid = new AcGeo.Point3d(ptTopTextMid.X + dbBandinitHeight * 1.5 / 20.0, ptTopTextMid.Y, ptTopTextMid.Z);
                                        }
                                    }
                                    else if (dStartStation - dbStationMin2 <= dbBandinitHeight * 1.5 / 20.0)
                                    {
                                        // Example with height 50: the marker radius is 3.75, so an
                                        // in-spiral of length 3 still causes the pullback, and one
                                        // of length 4 does not.
                                        ptTopTextMid = new AcGeo.Point3d(ptTopTextMid.X + dbBandinitHeight * 1.5 / 20.0, ptTopTextMid.Y, ptTopTextMid.Z);
                                    }
                                    if (dEndStation == dbStationMax2)
                                    {
                                        if (dEndStation >= dbStationStart && dEndStation <= dbStationEnd)
                                        {
                                            ptTopTextMid2 = new AcGeo.Point3d(ptTopTextMid2.X - dbBandinitHeight * 1.5 / 20.0, ptTopTextMid2.Y, ptTopTextMid2.Z);
                                        }
                                    }
                                    else if (dbStationMax2 - dEndStation <= dbBandinitHeight * 1.5 / 20.0)
                                    {
                                        ptTopTextMid2 = new AcGeo.Point3d(ptTopTextMid2.X - dbBandinitHeight * 1.5 / 20.0, ptTopTextMid2.Y, ptTopTextMid2.Z);
                                    }

                                    AcDb.Line pLine2 = new AcDb.Line(ptTopTextMid, ptTopTextMid2);
                                    pLine2.ColorIndex = (int)iColor;
                                    pLine2.Layer = strLayerName;
                                    wd.Geometry.Draw(pLine2);
                                    AeccCustomDraw.Logic.CMText mText = new AeccCustomDraw.Logic.CMText();
                                    mText.LayerName = strLayerName;
                                    mText.Color = (ushort)iColor;
                                    mText.Align = 8;
                                    // The displayed radius is the arc's |R|. The L label uses the
                                    // arc length, not the group length.
                                    sourcestr = string.Format("R={0}", Math.Abs(dbRadius2).ToString("F3"));
                                    mText.TextString = sourcestr;
                                    // The R and L anchors use ptStartStation.Y, which is the
                                    // offset line here, so both labels sit beside the arc's offset
                                    // line.
                                    ptBottomTextMid = new AcGeo.Point3d((ptStartStation.X + ptEndStation.X) / 2, ptStartStation.Y + acrxEntryPoint.bandtxtheight * 0.1, ptBottomTextMid.Z);
                                    mText.Location = ptBottomTextMid;
                                    mText.TextHeight = acrxEntryPoint.bandtxtheight;
                                    mText.Create(wd);
                                    AeccCustomDraw.Logic.CMText mText2 = new AeccCustomDraw.Logic.CMText();
                                    mText2.LayerName = strLayerName;
                                    mText2.Color = (ushort)iColor;
                                    mText2.Align = 2;
                                    double outl = 0;
                                    outl = pCurArc2.Length;
                                    sourcestr = string.Format("L={0}", outl.ToString("F3"));
                                    mText2.TextString = sourcestr;
                                    ptBottomTextMid = new AcGeo.Point3d(ptBottomTextMid.X, ptStartStation.Y - acrxEntryPoint.bandtxtheight * 0.1, ptBottomTextMid.Z);
                                    mText2.Location = ptBottomTextMid;
                                    mText2.TextHeight = acrxEntryPoint.bandtxtheight;
                                    mText2.Create(wd);
                                }
                                // The out-spiral part mirrors the in-spiral. It ramps from the
                                // full offset at the arc end down to the centre line at the group
                                // end.
                                if (dEndStation >= dbStationStart && dEndStation < dbStationEnd)
                                {
                                    ptStartStation = new AcGeo.Point3d(dEndStation - dbStationStart + varOriginBand.X, dbBandinitHeight / 2 + 1000.0 * rate / dbRadius2 + varOriginBand.Y, 0);
                                    if (dbStationMax2 >= dbStationStart && dbStationMax2 < dbStationEnd)
                                    {
                                        ptEndStation = new AcGeo.Point3d(dbStationMax2 - dbStationStart + varOriginBand.X, dbBandinitHeight / 2 + varOriginBand.Y, ptEndStation.Z);
                                    }
                                    else
                                    {
                                        // Example: with the arc ending at 200, the group ending at
                                        // 260 and the view ending at 230, the clipped end keeps
                                        // (260 - 230) / 60 = 0.5 of the full offset.
                                        ptEndStation = new AcGeo.Point3d(dbStationEnd - dbStationStart + varOriginBand.X, ptEndStation.Y, ptEndStation.Z);
                                        // A zero-length out-spiral keeps the end on the centre
                                        // line. Otherwise the clipped height is interpolated
                                        // linearly toward zero at dbStationMax2.
                                        if (dbStationMax2 - dEndStation == 0)
                                            ptEndStation = new AcGeo.Point3d(ptEndStation.X, dbBandinitHeight / 2 + varOriginBand.Y, ptEndStation.Z);
                                        else
                                            ptEndStation = new AcGeo.Point3d(ptEndStation.X, dbBandinitHeight / 2 + (dbStationMax2 - dbStationEnd) * (1000.0 * rate / dbRadius2) / (dbStationMax2 - dEndStation) + varOriginBand.Y, ptEndStation.Z);
                                    }
                                }
                                else if (dbStationMax2 > dbStationStart && dbStationMax2 < dbStationEnd)
                                {
                                    // The arc end lies before the view start here, so the start
                                    // height is interpolated at dbStationStart. Example with the
                                    // same 200 to 260 spiral and a view from 230: 0.5 of the
                                    // offset at the origin X.
                                    if (dbStationMax2 - dEndStation == 0)
                                        ptStartStation = new AcGeo.Point3d(ptStartStation.X, dbBandinitHeight / 2 + 1000.0 * rate / dbRadius2 + varOriginBand.Y, ptStartStation.Z);
                                    else
                                        ptStartStation = new AcGeo.Point3d(ptStartStation.X, dbBandinitHeight / 2 + (dbStationMax2 - dbStationStart) * (1000.0 * rate / dbRadius2) / (dbStationMax2 - dEndStation) + varOriginBand.Y, ptStartStation.Z);
                                    ptStartStation = new AcGeo.Point3d(varOriginBand.X, ptStartStation.Y, 0);
                                    ptEndStation = new AcGeo.Point3d(dbStationMax2 - dbStationStart + varOriginBand.X, dbBandinitHeight / 2 + varOriginBand.Y, 0);
                                }
                                else if (dbStationStart > dEndStation && dbStationEnd < dbStationMax2)
                                {
                                    if (dbStationMax2 - dEndStation == 0)
                                    {
                                        ptStartStation = new AcGeo.Point3d(ptStartStation.X, dbBandinitHeight / 2 + 1000.0 * rate / dbRadius2 + varOriginBand.Y, ptStartStation.Z);
                                        ptEndStation = new AcGeo.Point3d(ptEndStation.X, dbBandinitHeight / 2 + 1000.0 * rate / dbRadius2 + varOriginBand.Y, ptEndStation.Z);
                                    }
                                    else
                                    {
                                        ptStartStation = new AcGeo.Point3d(ptStartStation.X, dbBandinitHeight / 2 + (dbStationMax2 - dbStationStart) * (1000.0 * rate / dbRadius2) / (dbStationMax2 - dEndStation) + varOriginBand.Y, ptStartStation.Z);
                                        ptEndStation = new AcGeo.Point3d(ptEndStation.X, dbBandinitHeight / 2 + (dbStationMax2 - dbStationEnd) * (1000.0 * rate / dbRadius2) / (dbStationMax2 - dEndStation) + varOriginBand.Y, ptEndStation.Z);
                                    }
                                    ptStartStation = new AcGeo.Point3d(varOriginBand.X, ptStartStation.Y, 0);
                                    ptEndStation = new AcGeo.Point3d(dbStationEnd - dbStationStart + varOriginBand.X, ptEndStation.Y, ptEndStation.Z);
                                }
                                else
                                {
                                    // lpFlg3 false skips the out-spiral ramp, its centre-line
                                    // piece and its labels. The end-marker test below does not
                                    // depend on it.
                                    lpFlg3 = false;
                                }

                                // The end marker uses a strict comparison on both sides, unlike
                                // the start test. A group ending exactly at either range limit
                                // gets no marker. The type read here is that of the entity after
                                // the group.
                                if (dbStationMax2 > dbStationStart && dbStationMax2 < dbStationEnd)
                                {
                                    int iAfterEntityId = 0;
                                    iAfterEntityId = pSCS2.EntityAfter;
                                    pPreEntity = null;
                                    if (iAfterEntityId <= nCount2 && iAfterEntityId > 0)
                                    {
                                        pPreEntity = oAlignEnts.EntityAtId(iAfterEntityId);
                                    }
                                    if (pPreEntity != null)
                                    {
                                        // There is no type exclusion here. A following spiral
                                        // keeps tpflags 0 and still gets a marker, and a following
                                        // tangent gets 2.
                                        AeccAlignmentEntityType nType = pPreEntity.Type;
                                        int tpflags = 0;
                                        if (nType == AeccAlignmentEntityType.aeccTangent)
                                            tpflags = 2;
                                        else if (nType == AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup ||
                                            nType == AeccAlignmentEntityType.aeccArc)
                                            tpflags = 1;
                                        gphm = new AeccCustomDraw.Logic.CGPCirLineHM();
                                        gphm.LayerName = strLayerName;
                                        gphm.Color = (ushort)iColor;
                                        // The text again goes through getAheadSta, while Outpos
                                        // uses the raw dbStationMax2.
                                        sourcestr = acrxEntryPoint.sokudenview(acrxEntryPoint.getAheadSta(dbStationMax2, ref oSE));
                                        gphm.TextString = sourcestr;
                                        gphm.Radius = dbBandinitHeight * 1.5 / 20.0;
                                        gphm.HatchType = (Int64)tpflags;
                                        gphm.LineLength = dbBandinitHeight / 2;
                                        gphm.TextHeight = acrxEntryPoint.bandtxtheight;

                                        gphm.Outpos = new AcGeo.Point3d(dbStationMax2 - dbStationStart + varOriginBand.X, dbBandinitHeight / 2 + varOriginBand.Y, 0.0);
                                        gphm.BlockTableRecord = new AcDb.BlockTableRecord();
                                        gphm.Create(wd);
                                    }
                                }
                                if (lpFlg3)
                                {
                                    AcDb.Line pLine = new AcDb.Line(ptStartStation, ptEndStation);
                                    pLine.Layer = strLayerName;
                                    pLine.ColorIndex = (int)iColor;
                                    wd.Geometry.Draw(pLine);
                                    ptTopTextMid = new AcGeo.Point3d(ptStartStation.X, dbBandinitHeight / 2 + varOriginBand.Y, ptTopTextMid.Z);
                                    ptTopTextMid2 = new AcGeo.Point3d(ptEndStation.X, ptTopTextMid.Y, ptTopTextMid2.Z);
                                    // Only the group-end side is pulled back. The start side of
                                    // this piece meets the arc's centre-line piece.
                                    if (dbStationMax2 >= dbStationStart && dbStationMax2 <= dbStationEnd)
                                    {
                                        ptTopTextMid2 = new AcGeo.Point3d(ptTopTextMid2.X - dbBandinitHeight * 1.5 / 20.0, ptTopTextMid2.Y, ptTopTextMid2.Z);
                                    }

                                    AcDb.Line pLine2 = new AcDb.Line(ptTopTextMid, ptTopTextMid2);
                                    pLine2.Layer = strLayerName;
                                    pLine2.ColorIndex = (int)iColor;
                                    wd.Geometry.Draw(pLine2);

                                    double dbOut;
                                    dbOut = pSpiralOut2.Length;
                                    // Labels appear only for an out-spiral with length. This also
                                    // keeps a zero-width ramp out of the slope division.
                                    if (dbOut > 0.0)
                                    {
                                        AeccCustomDraw.Logic.CMText mText = new AeccCustomDraw.Logic.CMText();
                                        mText.LayerName = strLayerName;
                                        mText.Color = (ushort)iColor;
                                        mText.Angle = 180.0 * Math.Atan((ptEndStation.Y - ptStartStation.Y) / (ptEndStation.X - ptStartStation.X)) / Math.PI;
                                        mText.Align = 8;
                                        double dAA = 0.0;
                                        dAA = pSpiralOut2.A;
                                        sourcestr = string.Format("A={0}", dAA.ToString("F3"));
                                        mText.TextString = sourcestr;
                                        mText.TextHeight = acrxEntryPoint.bandtxtheight;
                                        ptBottomTextMid = new AcGeo.Point3d((ptStartStation.X + ptEndStation.X) / 2, (ptEndStation.Y + ptStartStation.Y) / 2, ptBottomTextMid.Z);
                                        double dy = (ptEndStation.Y - ptStartStation.Y) / (ptEndStation.X - ptStartStation.X);
                                        AcGeo.Point3d varPt = new AcGeo.Point3d(ptBottomTextMid.X - acrxEntryPoint.bandtxtheight * 0.1 * dy / Math.Sqrt(1 + dy * dy),
                                            ptBottomTextMid.Y + acrxEntryPoint.bandtxtheight * 0.1 / Math.Sqrt(1 + dy * dy), ptBottomTextMid.Z);
                                        mText.Location = varPt;
                                        mText.Create(wd);

                                        AeccCustomDraw.Logic.CMText mText2 = new AeccCustomDraw.Logic.CMText();
                                        mText2.Color = (ushort)iColor;
                                        mText2.LayerName = strLayerName;
                                        mText2.Align = 2;
                                        mText2.Angle = 180.0 * Math.Atan((ptEndStation.Y - ptStartStation.Y) / (ptEndStation.X - ptStartStation.X)) / Math.PI;
                                        sourcestr = string.Format("L={0}", dbOut.ToString("F3"));
                                        mText2.TextString = sourcestr;
                                        mText2.TextHeight = acrxEntryPoint.bandtxtheight;
                                        // L is pushed to the opposite side of the out-spiral ramp
                                        // by the same 0.1 text height.
                                        varPt = new AcGeo.Point3d(ptBottomTextMid.X + acrxEntryPoint.bandtxtheight * 0.1 * dy / Math.Sqrt(1 + dy * dy),
                                          ptBottomTextMid.Y - acrxEntryPoint.bandtxtheight * 0.1 / Math.Sqrt(1 + dy * dy), varPt.Z);
                                        mText2.Location = varPt;
                                        mText2.Create(wd);
                                    }
                                }
                            }
                        }
                        break;
                    // Entity types other than the four handled above draw nothing in the band.
                    default:
                        break;
                }
            }
        }
    }
}
