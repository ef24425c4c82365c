/*
 * Draws custom content into the bands of a Civil 3D profile view from inside a drawable overrule.
 * JPAeccProfileViewBandDraw sets the text height from the drawing scale and reads the alignment's
 * station label increments and prefix into instance fields. It then resolves the band's style name
 * and type, finds a matching entry in the band draw table with GetBandDrawInfo, and calls that
 * entry's static draw function, passing itself so the function can read and update the shared
 * fields. drawhoseikubun draws one labelled box per vertical curve of the finished-ground profile,
 * and drawkatakoukaku only draws the band frame. GetBannerType does a similar table lookup for
 * profile view header names.
 */
using System;
using Autodesk.AECC.Interop.UiLand;
using Autodesk.AutoCAD.DatabaseServices;
using AeccDb = Autodesk.AECC.Interop.Land;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using ADIMap = Autodesk.AutoCAD.Interop;
using ADIMAPconmon = Autodesk.AutoCAD.Interop.Common;
using AeccCustomDraw;
using Civil3dDB = Autodesk.Civil.DatabaseServices;
using AeccCustomDraw.Common;
using AeccCustomDraw.DataIo.SettingsIO;
using AeccCustomDraw.Common.CADAPI;
using AeccCustomDraw.Common.CivilAPI;

namespace AeccCustomDraw
{
    public partial class AcrxEntryPoint : DrawableOverrule
    {
        #region JPAeccProfileViewBandDraw

        //-----------------------------------↓↓↓垂直形状図バンド表示関数↓↓↓-------------------------------------------

        //コールバックの不都合を飲み込むパブリックメソッド
        public bool JPAeccProfileViewBandDraw(Civil3dDB.ProfileView proFileView, Point3d varOriginBand,
                                                int nBandIndex, WorldDraw wd)
        {
            // Every early exit returns this false value; it becomes true only after a draw
            // function has been dispatched.
            bool retval = false;

            string message = string.Empty;

            // Sets a first text height from DIMSCALE, kept only when the unit zone settings below
            // cannot be read. For example, DIMSCALE 100 gives 100 * 2.5 / 1000 = 0.25.
            Database db = HostApplicationServices.WorkingDatabase;
            dimscale = db.Dimscale;				// Get DIMSCALE value
            bandtxtheight = dimscale * 2.5 / 1000;

            int luprec = db.Luprec;

            IAeccDocument aeccDoc = (IAeccDocument)(this.aeccApp.ActiveDocument);
            ADIMAPconmon.AcadDatabase adiMapActDb = (ADIMAPconmon.AcadDatabase)this.acadApp.ActiveDocument.Database;
            AeccDb.IAeccDatabase aeccDb = (AeccDb.IAeccDatabase)this.aeccApp.ActiveDocument.Database;

            // Each level of the settings chain is null-checked; if any level is missing, the
            // DIMSCALE-based height from above is kept.
            if (adiMapActDb != null && aeccDb != null)
            {
                AeccDb.IAeccSettingsRoot settingsRoot = aeccDb.Settings;
                if (settingsRoot != null)
                {
                    AeccDb.IAeccSettingsDrawing settingsDrawing = settingsRoot.DrawingSettings;
                    if (null != settingsDrawing)
                    {
                        AeccDb.IAeccSettingsUnitZone settingsZUnitZone = settingsDrawing.UnitZoneSettings;
                        if (null != settingsZUnitZone)
                        {
                            // 単位設定から縮尺を決定する
                            double unitScale = 1000;
                            // The drawing scale from the Civil 3D unit settings replaces the
                            // initial 1000. A scale of 500 gives a text height of 500 * 2.5 / 1000
                            // = 1.25.
                            unitScale = settingsZUnitZone.DrawingScale;
                            bandtxtheight = unitScale * 2.5 / 1000;
                        }
                    }
                }
            }

            AeccDb.IAeccAlignment aeccAlignment = null;

            //バンドの表示に必要なオブジェクトの取得を行えているかどうか
            this.pProfileView = null;
            // GetInterface fills the profile view and its alignment by ref. The field is cleared
            // first so a view from an earlier call is never reused. If the lookup fails, nothing
            // is drawn and false is returned.
            if (false == GetInterface(aeccDoc, proFileView, ref this.pProfileView, ref aeccAlignment))
            {
                return retval;
            }

            // With no alignment the whole band lookup is skipped and the method returns false.
            if (aeccAlignment != null)			//メジャーステーションとマイナーステーションのラベルセットを調べる
            {
                AeccDb.AeccAlignmentLabelSet alnLabelSet = aeccAlignment.LabelSet;
                AeccDb.IAeccLabelMajorStationSet labelMajorStationSet = alnLabelSet.MajorStationLabelSet;
                AeccDb.IAeccLabelMinorStationSet labelMinorStationSet = alnLabelSet.MinorStationLabelSet;

                int nmCount = 0;
                int nnCount = 0;
                int iloop1, iloop2;

                nmCount = labelMajorStationSet.Count;					//メジャーステーションラベルのアイテム数
                nnCount = labelMinorStationSet.Count;					//マイナーステーションラベルのアイテム数

                #region Step1:start

                // Reset before the scan so a label style with no prefix and no "|FD" does not
                // carry over values from an earlier band draw.
                staview = 0;
                stapre = string.Empty;

                // Only the first item of the major-station type is used, because the loop breaks
                // after reading it. That item supplies the major increment and the text of its
                // first text component.
                for (iloop1 = 0; iloop1 < nmCount; iloop1++)
                {
                    AeccDb.IAeccLabelMajorStationSetItem labelMajorStaItem =
                                                            labelMajorStationSet.Item(iloop1);

                    if (labelMajorStaItem.Type ==
                        AeccDb.AeccLabelSetType.aeccAlignmentMajorStationsLabelSet)
                    {
                        majorval = labelMajorStaItem.Increment;
                        AeccDb.IAeccLabelStyleTextComponents styleTxt =
                                                        labelMajorStaItem.Style.TextComponents;

                        if (styleTxt.Count > 0)
                        {
                            AeccDb.AeccPropertyString contents = styleTxt[0].Contents;
                            string strDname = string.Empty;
                            string strval = contents.Value;
                            int j = -1;
                            // The prefix is everything before the first "<". A contents value
                            // "ABC<...>" gives stapre "ABC", and a value starting with "<" gives
                            // an empty prefix.
                            j = strval.IndexOf("<");

                            if (j != -1) stapre = strval.Substring(0, j); /* 接頭文字の抽出 */
                            // Finding "|FD" anywhere in the contents sets staview to 1; it stays 0
                            // when the marker is absent.
                            j = strval.IndexOf("|FD");

                            if (j != -1) staview = 1;  /* フィートのための表示か */
                        }
                        break;
                    }
                }

                // When the minor-station set is empty, minorval takes the major increment so it
                // still comes from this alignment.
                if (nnCount <= 0) minorval = majorval;

                // The first item of the minor-station type supplies minorval and the loop stops.
                // If the set has items but none of this type, minorval keeps its earlier value.
                for (iloop2 = 0; iloop2 < nnCount; iloop2++)
                {
                    AeccDb.IAeccLabelMinorStationSetItem labelMinorStaItem =
                                                            labelMinorStationSet.Item(iloop2);

                    if (labelMinorStaItem.Type ==
                        AeccDb.AeccLabelSetType.aeccAlignmentMinorStationsLabelSet)
                    {
                        minorval = labelMinorStaItem.Increment;
                        AeccDb.IAeccLabelStyleTextComponents styleTxt =
                            labelMinorStaItem.Style.TextComponents;

                        if (styleTxt.Count > 0)
                        {
                            AeccDb.IAeccLabelStyleTextComponent txt = styleTxt[0];
                        }
                        break;
                    }
                }

                #endregion:end

                AeccDb.IAeccProfileViewBandSet bandset = this.pProfileView.BandSet;
                if (null != bandset)
                {
                    int nbcnt = bandset.Count;
                    // nBandIndex selects the band being drawn from the view's band set; the same
                    // index is passed on to the draw function.
                    AeccDb.IAeccProfileViewBandSetItem profileband = bandset.Item(nBandIndex);
                    AeccDb.IAeccBandStyle idbandStyle = null;

                    if (profileband != null)
                    {
                        // An exception while reading the band style is swallowed. The style stays
                        // null and the else branch below returns false.
                        try
                        {
                            idbandStyle = profileband.BandStyle;		//現在のバンドスタイルを取得する
                        }
                        catch { }

                        string bandname = string.Empty;

                        if (idbandStyle != null)
                        {
                            bandname = idbandStyle.Name;
                            // The style name and type are stored on the instance, where
                            // GetBandDrawInfo and the draw functions read them.
                            bandName = bandname;			//バンドのスタイル名を取得する
                            bandstype = idbandStyle.Type;	//バンドスタイルタイプを取得する
                        }
                        else return retval;
                    }
                    else return retval;
                }
                else return retval;


                //閲覧図バンドの表示スタイルが、描画スタイルと
                //合致するかどうかを調べ、合致するものが
                //見つかったら、それに対応した表示関数を呼ぶ

                bool Is2009 = false;

                // GetBandDrawInfo chooses the table entry by style type and name prefix and
                // reports whether the name matched the 2009-style names.
                BANDDRAWINFO drawInfo = default(BANDDRAWINFO);
                if (GetBandDrawInfo(bandstype, ref bandName, ref Is2009, ref drawInfo))
                {
                    // CustomDrawFunc has the same signature as drawhoseikubun and drawkatakoukaku.
                    // Passing this lets those static functions reach the instance fields set
                    // above.
                    drawInfo.CustomDrawFunc(viewMode, pProfileView, nBandIndex, varOriginBand,
                                            drawInfo.TitleText, Is2009, wd, this);
                    retval = true;
                }
            }



            // Also reached with false when no table entry matches the band's style.
            return retval;
        }

        #endregion

        //-----------------------------------↓↓↓垂直形状図バンド図形関数↓↓↓-------------------------------------------

        #region drawhoseikubun

        //法線区分
        static void drawhoseikubun(AeccDb.AeccDisplayOrientation viewMode, AeccDb.IAeccProfileView profileView,
                               int nBandIndex, Point3d varOriginBand, string titletxt,
                               bool Is2009, WorldDraw wd, AcrxEntryPoint acrxEntryPoint)
        {
            // Draws one box per vertical curve of the finished-ground profile across the band. The
            // top half of each box shows "VCI" (100 times the grade change, in percent) and the
            // bottom half shows "VCL" (the curve length). The band's X axis is in station units
            // measured from the view start.
            AeccDb.IAeccProfileView currentView = profileView;/*描画中の閲覧図を取得*/

            /*グループにアクセス*/
            AeccDb.IAeccAlignment aeccAlignment = currentView.Parent;

            // The alignment's station equations are passed by ref to the station conversions
            // below.
            AeccDb.IAeccStationEquations seq = aeccAlignment.StationEquations;

            double staStart, staEnd;
            // This starting height is replaced at the processunits call by a value taken from the
            // band style's Height.
            double bandheight = acrxEntryPoint.bandx / 2;

            staStart = currentView.StationStart;
            staEnd = currentView.StationEnd;

            acrxEntryPoint.getBackSta(staEnd, ref seq, false);
            acrxEntryPoint.getBackSta1(staStart, ref seq, false);

            // The view's start and end stations are converted through the station equations; the
            // converted values are the station range drawn across the band.
            staStart = acrxEntryPoint.getBackSta1(staStart, ref seq);

            staEnd = acrxEntryPoint.getBackSta(staEnd, ref seq);

            double staStartVal;

            staStartVal = staStart;

            // backunits is the station that sits at the origin's X. Every X below is computed as
            // station - backunits + origin X.
            double backunits = staStartVal;

            Point3d pOrigin = varOriginBand;

            AeccDb.IAeccProfileViewBandSetItem pbst = currentView.BandSet.Item(nBandIndex);

            double txtheight = 0;

            /* 法線区分　垂直図表題高さ */
            txtheight = pbst.BandStyle.Height;

            bandheight = acrxEntryPoint.processunits(txtheight);

            AeccDb.IAeccDisplayStyle btstyle = null;
            AeccDb.IAeccDisplayStyle tbstyle = null;
            AeccDb.IAeccDisplayStyle whbstyle = null;
            AeccDb.IAeccBandTitleStyle hbStyle = null;
            AeccDb.IAeccProfile blryProfile = null;
            AeccDb.IAeccProfile kaProfile = null;

            // getBandCommonStyle fills the styles and profiles by ref. whbstyle gives the layer,
            // btstyle the border color, and blryProfile the profile whose curves are drawn;
            // titletxt may be replaced.
            acrxEntryPoint.getBandCommonStyle(profileView, nBandIndex, ref btstyle, ref tbstyle, ref whbstyle,
                                 ref hbStyle, ref titletxt, ref blryProfile, ref kaProfile);

            string createdate = string.Empty;

            // All lines and texts drawn below go on this single layer.
            string strlayer = whbstyle.Layer;

            AeccDb.IAeccProfile pPro;
            AeccDb.IAeccProfilePVIs pPros;
            int PviCnt = 0;
            double gradeIn = 0, gradeOut = 0;

            // In the 2009-style layout, the origin X is moved to the point of the view start
            // station at elevation 0. No frame is drawn in that layout.
            if (Is2009 == true)
            {
                double x333;
                double y;
                object station;

                profileView.FindXYAtStationAndElevation(staStartVal, 0, out x333, out y, out station);/*法線区分の図描の始点位置を変更するためのＸ座標を取得*/

                pOrigin = new Point3d(x333, pOrigin.Y, pOrigin.Z);
            }

            else
            {
                // In the other layout, DrawObiFrame draws the band frame with code 6 and may move
                // pOrigin through the ref argument.
                acrxEntryPoint.DrawObiFrame(profileView, nBandIndex, ref pOrigin, wd, 6);
            }

            AeccDb.IAeccProfiles pProfiss = aeccAlignment.Profiles;



            #region 横断形状が存在するか

            int nProfilepmCount = 0;
            int iloop3;

            nProfilepmCount = pProfiss.Count;
            int kocount = 0;

            // The band is drawn only if the alignment has at least one existing-ground profile.
            // Only its existence is checked; its data is not used.
            for (iloop3 = 0; iloop3 < nProfilepmCount; iloop3++)
            {
                if (pProfiss.Item(iloop3).Type == AeccDb.AeccProfileType.aeccExistingGround)
                {
                    kocount = 1;
                    break;
                }
            }

            // With no existing-ground profile the method ends here. In the non-2009 layout the
            // frame has already been drawn.
            if (kocount == 0) return;

            #endregion

            /*法線区分線**************/
            int colder = 256;
            // Border lines use the color of the band title style.
            colder = btstyle.Color;

            int colder1 = 256;
            // 256 is the AutoCAD color index for ByLayer. This is the default for the middle
            // divider and the texts unless getBandStyle replaces it.
            colder1 = 256;

            double texheight = acrxEntryPoint.bandtxtheight;
            string NameForm = acrxEntryPoint.dbstrForm;			//数値の桁数
            // getBandStyle may replace the color, text height and number format. The results are
            // written back to the instance fields, so later draws start from them.
            acrxEntryPoint.getBandStyle(profileView, "verticalgeometry", acrxEntryPoint.bandName, ref colder1,
                                        ref texheight, ref NameForm);

            acrxEntryPoint.bandtxtheight = texheight;
            acrxEntryPoint.dbstrForm = NameForm;

            string brystr = "L=1000.000";

            double dwidthScaleFactor = 1;
            Extents2d ext = CADCommon.FromAcDbTextStyleAndExtents(brystr, acrxEntryPoint.bandtxtheight);
            double leftpostionX = ext.MaxPoint.X;

            double backweight = ext.MinPoint.X;		//テキストの長さを取得

            double StaStart, StaEnd;		//閲覧図にある始点と終点

            AeccDb.AeccProfileType bType;

            // Curves are taken only from a finished-ground profile. A null profile or a profile of
            // any other type ends the method before any curve is drawn.
            if (blryProfile != null) bType = blryProfile.Type;
            else return;

            if (bType == AeccDb.AeccProfileType.aeccFinishedGround) pPro = blryProfile;

            else return;

            pPros = pPro.PVIs;
            PviCnt = pPros.Count;
            StaStart = pPro.StartingStation;
            StaEnd = pPro.EndingStation;

            int cubunno = -1;

            // Only PVIs that are curves are handled; plain grade-break PVIs are skipped by the
            // type test.
            for (int i = 0; i < PviCnt; i++)
            {
                AeccDb.IAeccProfilePVI pAeccProfilePVI = pPros.Item(i);

                if (!(pAeccProfilePVI is AeccDb.IAeccProfilePVICurve)) continue;

                AeccDb.IAeccProfilePVICurve pAeccProfilePVICurve =
                                            ((AeccDb.IAeccProfilePVICurve)pAeccProfilePVI);
               
                if (null == pAeccProfilePVICurve) continue;

                AeccDb.AeccProfilePVICurveType profliCurveType = pAeccProfilePVICurve.EntityType;

                double staSt1, staEd1;
                double elevSt1, elevEd1;

                // Parabolic, circular and asymmetric curves all provide the same begin and end
                // station, elevation and grade values. Any other curve type is skipped by the
                // final continue.
                if (profliCurveType == AeccDb.AeccProfilePVICurveType.aeccParabola)
                {
                    AeccDb.IAeccProfilePVICurveParabolic parabolic = ((AeccDb.IAeccProfilePVICurveParabolic)pAeccProfilePVI);

                    staSt1 = parabolic.BeginStation;  //凸・凹部の始点の測点
                    staEd1 = parabolic.EndStation;	//凸・凹部の終点の測点
                    elevSt1 = parabolic.BeginElevation;  //凸・凹部の始点の標高
                    elevEd1 = parabolic.EndElevation;  //凸・凹部の終点の標高

                    gradeIn = parabolic.GradeIn;     //凸・凹部の勾配線１の勾配
                    gradeOut = parabolic.GradeOut;    //凸・凹部の勾配線２の勾配
                }

                else if (profliCurveType == AeccDb.AeccProfilePVICurveType.aeccProfileArc)
                {
                    AeccDb.IAeccProfilePVICurveCircular iPvCirCur = ((AeccDb.IAeccProfilePVICurveCircular)pAeccProfilePVI);

                    staSt1 = iPvCirCur.BeginStation;
                    staEd1 = iPvCirCur.EndStation;
                    elevSt1 = iPvCirCur.BeginElevation;
                    elevEd1 = iPvCirCur.EndElevation;

                    gradeIn = iPvCirCur.GradeIn;     //凸・凹部の勾配線１の勾配
                    gradeOut = iPvCirCur.GradeOut;    //凸・凹部の勾配線２の勾配
                }

                else if (profliCurveType == AeccDb.AeccProfilePVICurveType.aeccAsymmetric)
                {
                    AeccDb.IAeccProfilePVICurveAsymmetric iPvcasy = ((AeccDb.IAeccProfilePVICurveAsymmetric)pAeccProfilePVI);

                    staSt1 = iPvcasy.BeginStation;
                    staEd1 = iPvcasy.EndStation;
                    elevSt1 = iPvcasy.BeginElevation;
                    elevEd1 = iPvcasy.EndElevation;

                    gradeIn = iPvcasy.GradeIn;     //凸・凹部の勾配線１の勾配
                    gradeOut = iPvcasy.GradeOut;    //凸・凹部の勾配線２の勾配
                }

                else continue; //次のループ

                // Narrows the drawn range to the profile's own station range. For example, a view
                // of 0 to 500 with a profile of 50 to 450 gives 50 to 450. backunits is not
                // changed, so X still counts from the original view start.
                if (staStart < StaStart) staStart = StaStart;
                if (staEnd > StaEnd) staEnd = StaEnd;

                cubunno += 1;

                //法線区分情報記入値の値
                string handah;

                Point3d pPoint20, pPoint1, pP2, pP3;

                pP2 = new Point3d(0, 0, 0);
                pP3 = new Point3d(0, 0, 0);

                double stationPPI = 0.00;
                double elevationPPI = 0.00;

                stationPPI = pPros.Item(i).Station;
                elevationPPI = pPros.Item(i).Elevation;

                // Case 1: the curve starts inside the view. It is drawn from its start to its end,
                // or to the view end if it runs past. Stations map to X one-to-one: with staSt1 =
                // 120, backunits = 100 and origin X = 50, the start line sits at X = 70. A curve
                // that starts before the view is drawn by the next branch from the view start.
                if (staSt1 >= staStart && staSt1 < staEnd)
                {
                    /*始点位置*/
                    pPoint20 = new Point3d((staSt1 - backunits) + pOrigin.X, bandheight + pOrigin.Y, 0);
                    // The left vertical edge of the box runs from the band top down to the band
                    // bottom at the curve's start X.
                    pPoint1 = new Point3d(pPoint20.X, pOrigin.Y, 0);

                    Line Cline = new Line(pPoint20, pPoint1);
                    Cline.ColorIndex = colder;

                    /*終始点位置*/
                    if (staEd1 >= staStart && staEd1 <= staEnd)
                        pP2 = new Point3d((staEd1 - backunits) + pOrigin.X, pPoint1.Y, pPoint1.Z);
                    else
                        pP2 = new Point3d((staEnd - backunits) + pOrigin.X, pPoint1.Y, pPoint1.Z);

                    /* 上端線Ｙ座標 */
                    pPoint20 = new Point3d(pPoint20.X, bandheight + pOrigin.Y, 0);
                    pP2 = new Point3d(pP2.X, bandheight + pOrigin.Y, 0);

                    Line Cline2 = new Line(pPoint20, pP2);
                    Cline2.ColorIndex = colder;

                    /* 下端線 */
                    pPoint20 = new Point3d(pPoint20.X, pOrigin.Y, pPoint20.Z);
                    pP2 = new Point3d(pP2.X, pOrigin.Y, pP2.Z);

                    Line Cline1 = new Line(pPoint20, pP2);
                    Cline1.ColorIndex = colder;

                    /* 中央の区切り線 */
                    pPoint20 = new Point3d(pPoint20.X, (bandheight / 2) + pOrigin.Y, 0);
                    pP2 = new Point3d(pP2.X, (bandheight / 2) + pOrigin.Y, 0);

                    Line Cline0 = new Line(pPoint20, pP2);
                    // The middle divider uses the band style color, while the outer lines use the
                    // title style color.
                    Cline0.ColorIndex = colder1;

                    // This closes the box with a vertical line at the right edge, from band top to
                    // band bottom.
                    pP3 = new Point3d(pP2.X, bandheight + pOrigin.Y, 0);
                    pP2 = new Point3d(pP2.X, pOrigin.Y, 0);
                    Line Cline3 = new Line(pP3, pP2);
                    Cline3.ColorIndex = colder;

                    /**符号値の第一記入点座標*/
                    pP3 = new Point3d((pPoint20.X + pP2.X) / 2, ((3 * bandheight) / 4) + pOrigin.Y, pP3.Z);

                    MText mtext1 = new MText();
                    mtext1.ColorIndex = colder1;
                    mtext1.TextHeight = acrxEntryPoint.bandtxtheight;

                    // Shows the grade change times 100 with three decimals. For example, gradeIn
                    // -0.02 and gradeOut 0.015 give "VCI=3.500%".
                    handah = string.Format("VCI={0}%", (100 * (gradeOut - gradeIn)).ToString("F3"));

                    mtext1.Contents = handah;
                    mtext1.Location = pP3;
                    mtext1.Attachment = AttachmentPoint.MiddleCenter;

                    /**符号値の第二記入点座標*/
                    pP3 = new Point3d((pPoint20.X + pP2.X) / 2, ((1 * bandheight) / 4) + pOrigin.Y, pP3.Z);

                    MText mtext11 = new MText();
                    mtext11.ColorIndex = colder1;
                    mtext11.TextHeight = acrxEntryPoint.bandtxtheight;

                    // Uses the full curve length, even when the box is cut at the view end. For
                    // example, 120 to 180 gives "VCL=60.000M".
                    handah = string.Format("VCL={0}M", (staEd1 - staSt1).ToString("F3"));

                    mtext11.Contents = handah;
                    mtext11.Location = pP3;
                    mtext11.Attachment = AttachmentPoint.MiddleCenter;

                    /* 法線区分線 */
                    Cline.Layer = strlayer;
                    Cline2.Layer = strlayer;
                    Cline1.Layer = strlayer;
                    Cline0.Layer = strlayer;
                    Cline3.Layer = strlayer;

                    /* 符号値 */
                    mtext1.Layer = strlayer;
                    mtext11.Layer = strlayer;

                    #region 2016入替え詳細

                    // The entities are never added to the database. Each one is drawn into the
                    // WorldDraw and then disposed in the same pass.
                    wd.Geometry.Draw(Cline);
                    wd.Geometry.Draw(Cline2);
                    wd.Geometry.Draw(Cline1);
                    wd.Geometry.Draw(Cline0);
                    wd.Geometry.Draw(Cline3);
                    wd.Geometry.Draw(mtext1);
                    wd.Geometry.Draw(mtext11);
                    Cline.Dispose();
                    Cline2.Dispose();
                    Cline1.Dispose();
                    Cline0.Dispose();
                    Cline3.Dispose();
                    mtext1.Dispose();
                    mtext11.Dispose();

                    #endregion
                }
                else if (staEd1 > staStart && staSt1 < staEnd)
                {
                    // The right edge is cut at the range end in the same way as the first case.
                    double staEd1w = Math.Min(staEd1, staEnd);
                    pPoint20 = new Point3d((staStart - backunits) + pOrigin.X, bandheight + pOrigin.Y, 0);
                    pPoint1 = new Point3d(pPoint20.X, pOrigin.Y, 0);

                    Line Cline = new Line(pPoint20, pPoint1);
                    Cline.ColorIndex = colder;

                    /* 上端線座標 */

                    pPoint20 = new Point3d(pPoint20.X, bandheight + pOrigin.Y, 0);
                    pP2 = new Point3d((staEd1w - backunits) + pOrigin.X, bandheight + pOrigin.Y, 0);

                    Line Cline2 = new Line(pPoint20, pP2);
                    Cline2.ColorIndex = colder;

                    pPoint20 = new Point3d(pPoint20.X, pOrigin.Y, 0);
                    pP2 = new Point3d(pP2.X, pOrigin.Y, 0);

                    Line Cline1 = new Line(pPoint20, pP2);
                    Cline1.ColorIndex = colder;

                    /* 中央の区切り線 */

                    pPoint20 = new Point3d(pPoint20.X, ((1 * bandheight) / 2) + pOrigin.Y, pPoint20.Z);
                    // As in the first case, the divider sits at half the band height and uses the
                    // band style color.
                    pP2 = new Point3d(pP2.X, ((1 * bandheight) / 2) + pOrigin.Y, pP2.Z);
                    Line Cline0 = new Line(pPoint20, pP2);
                    Cline0.ColorIndex = colder1;

                    pP3 = new Point3d(pP2.X, bandheight + pOrigin.Y, 0);
                    pP2 = new Point3d(pP2.X, pOrigin.Y, 0);
                    Line Cline3 = new Line(pP3, pP2);
                    Cline3.ColorIndex = colder;

                    //**符号値の第一記入点座標**
                    pP3 = new Point3d((pPoint20.X + pP2.X) / 2, ((3 * bandheight) / 4) + pOrigin.Y, pP3.Z);

                    MText mtext1 = new MText();
                    mtext1.ColorIndex = colder1;
                    mtext1.TextHeight = acrxEntryPoint.bandtxtheight;


                    // The labels are the same as in the first case, so VCL still gives the full
                    // curve length, not the part shown.
                    handah = string.Format("VCI={0}%", (100 * (gradeOut - gradeIn)).ToString("F3"));

                    mtext1.Contents = handah;
                    mtext1.Location = pP3;
                    mtext1.Attachment = AttachmentPoint.MiddleCenter;

                    //**符号値の第二記入点座標**
                    pP3 = new Point3d((pPoint20.X + pP2.X) / 2, ((1 * bandheight) / 4) + pOrigin.Y, pP3.Z);

                    MText mtext11 = new MText();
                    mtext11.ColorIndex = colder1;
                    mtext11.TextHeight = acrxEntryPoint.bandtxtheight;

                    handah = string.Format("VCL={0}M", (staEd1 - staSt1).ToString("F3"));

                    mtext11.Contents = handah;
                    mtext11.Location = pP3;
                    mtext11.Attachment = AttachmentPoint.MiddleCenter;

                    /* 法線区分線 */

                    Cline.Layer = strlayer;
                    Cline2.Layer = strlayer;
                    Cline1.Layer = strlayer;
                    Cline0.Layer = strlayer;
                    Cline3.Layer = strlayer;

                    /* 符号値 */
                    mtext1.Layer = strlayer;
                    mtext11.Layer = strlayer;


                    #region 2016入替え詳細

                    // Drawn and then disposed in the same pass, as in the first case.
                    wd.Geometry.Draw(Cline);
                    wd.Geometry.Draw(Cline2);
                    wd.Geometry.Draw(Cline1);
                    wd.Geometry.Draw(Cline0);
                    wd.Geometry.Draw(Cline3);
                    wd.Geometry.Draw(mtext1);
                    wd.Geometry.Draw(mtext11);
                    Cline.Dispose();
                    Cline2.Dispose();
                    Cline1.Dispose();
                    Cline0.Dispose();
                    Cline3.Dispose();
                    mtext1.Dispose();
                    mtext11.Dispose();

                    #endregion
                }
            }
        }

        #endregion

        #region drawkatakoukaku

        //型式・工区
        static void drawkatakoukaku(AeccDb.AeccDisplayOrientation viewMode, AeccDb.IAeccProfileView profileView,
                               int nBandIndex, Point3d varOriginBand, string titletxt,
                               bool Is2009, WorldDraw wd, AcrxEntryPoint acrxEntryPoint)
        {
            // For this band, only the frame is drawn (code 7), and only outside the 2009-style
            // layout; in that layout nothing is drawn.
            Point3d varOriginBandTemp = varOriginBand;

            if (Is2009 == false)
            {
                acrxEntryPoint.DrawObiFrame(profileView, nBandIndex, ref varOriginBandTemp, wd, 7);
            }
        }

        #endregion

        /// <summary>
        /// ★Aecc垂直図バンドタイプから、異なる描画用関数ポインタを取得する　ビューのチェックあり
        /// ※2014以後のわかりにくい「こーどたいぷ」のタイプやアルファベット違いも反応するように文字列での判定も追加済み
        /// </summary>
        /// <param name="outDrawInfo"></param>
        /// <returns></returns>
        bool GetBandDrawInfo(AeccDb.AeccBandStyleType bandstype, ref string bandName, ref bool Is2009, ref BANDDRAWINFO outDrawInfo)
        {
            //法線区分：文字列の比較あり
            for (int i = 0; i < BANDDRAWINFO_COUNT; i++)
            {
                // Table entries are tried in order, and the first entry whose style type matches
                // and whose name is a prefix of bandName wins.
                if (bandstype == BandDrawInfo[i].bandstype)
                {
                    // IndexOf == 0 means the table name is a prefix of bandName. A prefix match on
                    // the main name selects the non-2009 layout.
                    if (bandName.IndexOf(BandDrawInfo[i].BandName) == 0) //２０１３以下版
                    {
                        Is2009 = false;
                        outDrawInfo = BandDrawInfo[i];
                        return true;
                    }
                    else
                    {
                        for (int j = 0; j < 2; j++)
                        {
                            // Up to two alternate names per entry are tried. Entries equal to
                            // string.Empty are skipped, because IndexOf of an empty string returns
                            // 0 and would match any name.
                            if (BandDrawInfo[i].BandName2009[j] != string.Empty && bandName.IndexOf(BandDrawInfo[i].BandName2009[j]) == 0)
                            {
                                Is2009 = true;
                                outDrawInfo = BandDrawInfo[i];
                                return true;
                            }
                        }
                    }
                }
            }
            // With no match, Is2009 is reset but outDrawInfo is left untouched. The caller only
            // uses it when true is returned.
            Is2009 = false;
            return false;       //該当のバンドタイプの図形はないので対応しない
        }

        /// <summary>
        /// ★Aecc垂直図ヘッダー名から、異なる描画用関数ポインタを取得する  ビューのチェックあり
        /// </summary>
        /// <param name="pviewstrStyle"></param>
        /// <returns></returns>
        BANNERTYPE GetBannerType(ref string pviewstrStyle, ref bool Is2009)
        {
            // Only the first three entries of the banner table are searched.
            for (int i = 0; i < 3; i++)
            {
                // The input is upper-cased and compared with CompareTo, so a table name matches
                // only if it is stored in upper case.
                if (pviewstrStyle.ToUpper().CompareTo(BannerDrawInfo[i].ViewName) == 0)
                {
                    Is2009 = false;
                    return BannerDrawInfo[i].BannerType;
                }

                for (int j = 0; j < 2; j++)
                {
                    // Empty alternate names are skipped; a match on an alternate name selects the
                    // 2009-style layout.
                    if (BannerDrawInfo[i].ViewName2009[j] != "" && pviewstrStyle.ToUpper().CompareTo(BannerDrawInfo[i].ViewName2009[j]) == 0)
                    {
                        Is2009 = true;
                        return BannerDrawInfo[i].BannerType;
                    }
                }
            }
            // An unmatched header name gives btUnknown with Is2009 false.
            Is2009 = false;
            return BANNERTYPE.btUnknown;       //該当のバンドタイプの図形はないので対応しない
        }
    }
}
