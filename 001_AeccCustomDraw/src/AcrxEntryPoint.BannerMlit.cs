/*
 * Draws vertical-curve annotations for the finished-ground profiles of an alignment into a profile
 * view through the WorldDraw passed in, and holds the station-equation arithmetic those
 * annotations rely on. drawbanner2 converts the view's station range with getBackSta1 and
 * getBackSta. It keeps only curves whose start and end fall inside both the view and the profile.
 * For each such curve it draws three lines and five texts: two rotated station texts, a VCL length
 * text and a VCR text. Station texts are passed through getAheadSta and then formatted by
 * sokudenview. When Is2009 is set, a profile is drawn only if its override uses one of the label
 * styles that IsCustomDraw_LabelSet looks for.
 */
using System;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AECC.Interop.Land;
using Autodesk.AutoCAD.ApplicationServices;
using Acad = Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
//------------------DrawableOverrule---------
using AeccCustomDraw.Logic;
using DA = Autodesk.AutoCAD.DatabaseServices;

namespace AeccCustomDraw
{
    //------------------DrawableOverrule---------
    public partial class AcrxEntryPoint : DrawableOverrule
    {
        /// <summary>
        /// Draws the annotations of every qualifying curve in one profile view. Drawing x is the
        /// station offset from the view start added to workPoint.X, and vecscale multiplies
        /// elevation differences into drawing Y. If no profile of the alignment is both
        /// finished-ground and visible, the method returns early and draws nothing. Apa is taken by
        /// ref but is only read here.
        /// </summary>
        private void drawbanner2(IAeccProfileView profileView, double vecscale, ref Point3d Apa, bool Is2009, WorldDraw wd)
        {
            IAeccAlignment pAlignment = profileView.Parent;//平面線形
            IAeccProfiles pProfiles = pAlignment.Profiles;//縦断線形
            int proCount = 0;
            int proIndex = 0;
            IAeccStationEquations GdnStations = pAlignment.StationEquations;//関係式システム

            //実在の線形範囲
            double bnSta;
            double enSta;
            double distvE;
            double sStaBack;
            double eStaBack;
            // workPoint starts as a copy of Apa; only its X may be replaced below.
            Point3d workPoint = Apa;

            // distvE is the elevation that maps to workPoint.Y, since an elevation e is drawn at
            // (e - distvE) * vecscale + workPoint.Y. With distvE 50 and vecscale 10, an elevation
            // of 55 lands 50 units above the base point.
            distvE = profileView.ElevationMin;
            sStaBack = profileView.StationStart;
            eStaBack = profileView.StationEnd;
            // Both calls map an equation station into a raw station by way of the equations. The
            // start uses getBackSta1, which returns a station below the first equation's raw back
            // station unchanged. The end uses getBackSta, which has no such early return.
            sStaBack = getBackSta1(sStaBack, ref GdnStations);
            eStaBack = getBackSta(eStaBack, ref GdnStations);
            // orgSta is fixed here from the view's converted start station. Every x
            // coordinate is measured from it, so a curve at station bSta is drawn at bSta - orgSta
            // + workPoint.X.
            double orgSta = sStaBack;

            // With Is2009 the base X comes from the view itself. FindXYAtStationAndElevation gives
            // the drawing point of the converted start station at elevation 0, and only its X is
            // kept; Y and Z stay those of Apa.
            if (Is2009)
            {
                double px;
                double py;
                object oy;
                profileView.FindXYAtStationAndElevation(sStaBack, 0, out px, out py, out oy);
                workPoint = new Point3d(px, Apa.Y, Apa.Z);
            }

            pProfiles = pAlignment.Profiles;
            proCount = pProfiles.Count;
            //当該施行・路線の縦断線があるかどうかチェック
            int rFlg = 0;
            for (int j = 0; j < proCount; j++)
            {
                AeccProfile chkProfile = pProfiles.Item(j);
                AeccProfileType vType = chkProfile.Type;
                Boolean vVisable = chkProfile.Visible;
                if (vType == AeccProfileType.aeccFinishedGround & vVisable)
                {
                    rFlg = 1;
                    break;
                }
            }
            if (rFlg == 0)
            {
                return;
            }
            //-----------------------------------------
            bnSta = sStaBack;
            enSta = eStaBack;
            IAeccProfileOverrides profileOvers = profileView.Overrides;//オーバライド
            IAeccProfileOverride profileOver;
            int Count;
            //----------------
            IAeccProfilePVI thePVI;
            IAeccProfilePVIs thePVIs;
            int pviCount;
            int pviIndex;
            //--------------------
            IAeccProfile pProfile;
            //-----------------------------------------
            string LineExtensionLineLayer = "";
            //-----------------------
            IAeccProfilePVICurve vCurve;
            AeccProfilePVICurveType pType;
            IAeccProfilePVICurveParabolic pPara;
            IAeccProfilePVICurveCircular pArc;
            IAeccProfilePVICurveAsymmetric pAsy;
            double bSta;
            double eSta;
            double bEle;
            double eEle;
            double IGra;
            double OGra;
            double vRadi = 0;
            //-------
            DA.Line aLine = null;
            CMText aText;
            Point3d bPoint;
            Point3d ePoint;
            Point3d tPoint;
            double textHeight = 2.5;

            //--------------
            bnSta = sStaBack;
            enSta = eStaBack;

            // Count is read once from the view's overrides and reused for every profile in the
            // loop.
            Count = profileOvers.Count;
            pProfiles = pAlignment.Profiles;
            proCount = pProfiles.Count;
            proIndex = 0;
            // Walks every profile of the alignment and draws curves for each finished-ground
            // profile that passes the override test below.
            for (proIndex = 0; proIndex < proCount; proIndex++)
            {
                pProfile = pProfiles.Item(proIndex);
                if (pProfile.Type != AeccProfileType.aeccFinishedGround)
                {
                    continue;
                }

                // pflg becomes 1 only when three things hold: an override exists for this profile,
                // its Draw is true and, with Is2009, its label set passes IsCustomDraw_LabelSet. A
                // profile with no override in the view is skipped as well.
                int pflg = 0;
                int overIndex = 0;
                for (; overIndex < Count; overIndex++)
                {
                    profileOver = profileOvers.Item(overIndex);
                    // Overrides are matched by comparing Profile with pProfile using ==. The first
                    // match decides, and later overrides for the same profile are not looked at.
                    if (profileOver.Profile == pProfile)
                    {
                        // && binds tighter than ||, so this reads Draw == false || (Is2009 &&
                        // label check fails). IsCustomDraw_LabelSet is therefore called only when
                        // Draw is true and Is2009 is set.
                        if (profileOver.Draw == false ||
                            Is2009 && IsCustomDraw_LabelSet(profileOver) == false)
                        {
                            break;
                        }

                        pflg = 1;
                        break;
                    }
                }

                if (pflg != 1)
                {
                    continue;
                }

                //------------
                int StartSta;
                //------------
                StartSta = 256;
                LineExtensionLineLayer = string.Empty;

                // The layer and colour index come from the profile style's
                // LineExtensionDisplayStyle2d. They are read once per profile and then set on
                // every line and text of that profile's curves.
                AeccDisplayStyle eStyle = pProfile.get_Style().LineExtensionDisplayStyle2d;
                LineExtensionLineLayer = eStyle.Layer;
                StartSta = eStyle.Color;

                // bnSta and enSta now hold this profile's own start and end stations and serve as
                // the clip limits for its curves.
                bnSta = pProfile.StartingStation;
                enSta = pProfile.EndingStation;

                //-------------------                   
                thePVIs = pProfile.PVIs;
                // pviCount is read once, and each PVI is fetched by index.
                pviCount = thePVIs.Count;

                for (pviIndex = 0; pviIndex < pviCount; pviIndex++)
                {
                    thePVI = thePVIs.Item(pviIndex);
                    // Only PVIs that are also curves are annotated; a PVI without a curve is
                    // skipped by this test.
                    if (thePVI is IAeccProfilePVICurve)
                    {
                        vCurve = (IAeccProfilePVICurve)(object)thePVI;
                        if (vCurve != null)
                        {
                            pType = vCurve.EntityType;
                            // Each of the three curve kinds fills the same seven locals. Any other
                            // curve type skips the PVI before anything is drawn.
                            if (pType == AeccProfilePVICurveType.aeccParabola)//標準縦断曲線
                            {
                                pPara = (IAeccProfilePVICurveParabolic)(object)vCurve;
                                bSta = pPara.BeginStation;
                                eSta = pPara.EndStation;
                                bEle = pPara.BeginElevation;
                                eEle = pPara.EndElevation;
                                IGra = pPara.GradeIn;
                                OGra = pPara.GradeOut;
                                vRadi = pPara.Radius;
                            }
                            else if (pType == AeccProfilePVICurveType.aeccProfileArc)//円曲線縦断
                            {
                                pArc = (IAeccProfilePVICurveCircular)(object)vCurve;
                                bSta = pArc.BeginStation;
                                eSta = pArc.EndStation;
                                bEle = pArc.BeginElevation;
                                eEle = pArc.EndElevation;
                                IGra = pArc.GradeIn;
                                OGra = pArc.GradeOut;
                                vRadi = pArc.Radius;
                            }
                            else if (pType == AeccProfilePVICurveType.aeccAsymmetric)//非対称縦断曲線
                            {
                                pAsy = (IAeccProfilePVICurveAsymmetric)(object)vCurve;

                                bSta = pAsy.BeginStation;
                                eSta = pAsy.EndStation;
                                bEle = pAsy.BeginElevation;
                                eEle = pAsy.EndElevation;
                                IGra = pAsy.GradeIn;
                                OGra = pAsy.GradeOut;
                                vRadi = pAsy.VerticalLength1;
                            }
                            else
                            {
                                continue;
                            }

                            // This narrows the view range to the profile's own extent. The
                            // narrowing is held in locals, so sStaBack and eStaBack keep the
                            // view range for later profiles and PVIs.
                            double lStaBack = sStaBack;
                            double lEndBack = eStaBack;
                            if (lStaBack < bnSta)
                            {
                                lStaBack = bnSta;
                            }

                            if (lEndBack > enSta)
                            {
                                lEndBack = enSta;
                            }

                            // curEle is the PVI's own elevation, which joins both curve-end
                            // elevations in the min or max below.
                            double curEle = thePVI.Elevation;

                            // A curve is annotated only when it lies wholly inside the clipped
                            // range: bSta in [lStaBack, lEndBack) and eSta in [lStaBack,
                            // lEndBack]. With a view from 100 to 400 and a profile from 0 to 350,
                            // the range is 100..350. A curve from 300 to 360 is therefore left out
                            // even though it starts inside.
                            if (bSta >= lStaBack & bSta < lEndBack
                                & eSta >= lStaBack && eSta <= lEndBack)
                            {
                                double elevMin = 0;
                                double elevMax = 0;
                                // vLen is the elevation margin between the extreme of the curve's
                                // three elevations and the horizontal VCL line. It is in elevation
                                // units, so the drawn gap is 6 * vecscale.
                                double vLen = 6;

                                // When GradeOut is below GradeIn, the annotation goes below the
                                // curve; otherwise, including equal grades, it goes above. For
                                // bEle 55, eEle 54 and PVI elevation 57, this branch takes the
                                // minimum 54 and places the base line at 48.
                                if (OGra < IGra)
                                {
                                    elevMin = bEle;
                                    if (eEle < elevMin)
                                    {
                                        elevMin = eEle;
                                    }

                                    if (curEle < elevMin)
                                    {
                                        elevMin = curEle;
                                    }
                                    elevMin = elevMin - vLen;

                                    // This is the vertical leader at the curve start, running from
                                    // bEle down to elevMin. Take orgSta 100, workPoint at the
                                    // origin, distvE 50 and vecscale 10. Then bSta 120 with bEle
                                    // 55 gives (20, 50), and elevMin 48 gives (20, -20).
                                    bPoint = new Point3d(bSta - orgSta + workPoint.X, (bEle - distvE) * vecscale + workPoint.Y, workPoint.Z);
                                    ePoint = new Point3d(bPoint.X, (elevMin - distvE) * vecscale + workPoint.Y, 0);
                                    aLine = new DA.Line(bPoint, ePoint);
                                    aLine.ColorIndex = StartSta;
                                    aLine.Layer = LineExtensionLineLayer;
                                    wd.Geometry.Draw(aLine);
                                    aLine.Dispose();

                                    // The begin-station text is rotated 90 degrees and set one
                                    // processscale(1) unit left of the leader and above its lower
                                    // end. Its text is bSta passed through getAheadSta and then
                                    // formatted by sokudenview.
                                    aText = new CMText();
                                    aText.Color = (ushort)StartSta;
                                    aText.LayerName = LineExtensionLineLayer;
                                    aText.Align = 7;
                                    aText.Angle = 90;
                                    aText.TextString = sokudenview(getAheadSta(bSta - 0, ref GdnStations));
                                    aText.TextHeight = processscale(textHeight);
                                    tPoint = new Point3d(bPoint.X - processscale(1), ePoint.Y + processscale(1), bPoint.Z);
                                    aText.Location = tPoint;
                                    aText.Create(wd);

                                    //-------------
                                    bPoint = new Point3d(eSta - orgSta + workPoint.X, (elevMin - distvE) * vecscale + workPoint.Y, workPoint.Z);
                                    aLine = new DA.Line(bPoint, ePoint);
                                    aLine.ColorIndex = StartSta;
                                    aLine.Layer = LineExtensionLineLayer;
                                    wd.Geometry.Draw(aLine);
                                    aLine.Dispose();

                                    aText = new CMText();
                                    aText.Color = (ushort)StartSta;
                                    aText.LayerName = LineExtensionLineLayer;

                                    aText.Align = 8;
                                    // VCL is the station difference eSta - bSta with three
                                    // decimals, so a curve from 120 to 180 reads VCL=60.000m. It
                                    // sits above the middle of the base line, and the VCR text
                                    // sits below it.
                                    aText.TextString = string.Format("VCL={0:0.000}m", eSta - bSta);
                                    aText.TextHeight = processscale(textHeight);
                                    tPoint = new Point3d((bPoint.X + ePoint.X) / 2.0, ePoint.Y + processscale(1.0), bPoint.Z);
                                    aText.Location = tPoint;
                                    aText.Create(wd);

                                    aText = new CMText();
                                    aText.Color = (ushort)StartSta;
                                    aText.LayerName = LineExtensionLineLayer;

                                    aText.Align = 2;

                                    // vRadi holds the radius for parabolic and circular curves but
                                    // VerticalLength1 for asymmetric ones. For an asymmetric
                                    // curve, VCR therefore shows that length.
                                    aText.TextString = string.Format("VCR={0:0.000}m", vRadi);

                                    aText.TextHeight = processscale(textHeight);
                                    tPoint = new Point3d((bPoint.X + ePoint.X) / 2.0, ePoint.Y - processscale(1.0), bPoint.Z);
                                    aText.Location = tPoint;
                                    aText.Create(wd);

                                    // This is the closing leader at the curve end, running from
                                    // the base line up to eEle; ePoint is reused as its top.
                                    ePoint = new Point3d(bPoint.X, (eEle - distvE) * vecscale + workPoint.Y, bPoint.Z);
                                    aLine = new DA.Line(bPoint, ePoint);
                                    aLine.ColorIndex = StartSta;
                                    aLine.Layer = LineExtensionLineLayer;
                                    wd.Geometry.Draw(aLine);
                                    aLine.Dispose();

                                    // The end-station text is rotated like the first and placed
                                    // right of the closing leader, above the base line.
                                    aText = new CMText();
                                    aText.Color = (ushort)StartSta;
                                    aText.LayerName = LineExtensionLineLayer;

                                    aText.Align = 1;
                                    aText.Angle = 90;
                                    aText.TextString = sokudenview(getAheadSta(eSta - 0, ref GdnStations));
                                    aText.TextHeight = processscale(textHeight);
                                    tPoint = new Point3d(bPoint.X + processscale(1.0), bPoint.Y + processscale(1.0), 0);
                                    aText.Location = tPoint;
                                    aText.Create(wd);
                                }
                                else
                                {
                                    // This branch mirrors the one below the curve. It takes the
                                    // maximum of bEle, eEle and the PVI elevation and adds vLen,
                                    // so the leaders rise to a base line above the curve. The
                                    // texts shift below their anchors instead of above.
                                    elevMax = bEle;
                                    if (eEle > elevMax)
                                    {
                                        elevMax = eEle;
                                    }

                                    if (curEle > elevMax)
                                    {
                                        elevMax = curEle;
                                    }

                                    elevMax = elevMax + vLen;

                                    // Leader from bEle up to elevMax at the curve start. Using the
                                    // same numbers as the branch below the curve, an elevMax of 63
                                    // runs it from y 50 to y 130.
                                    bPoint = new Point3d(bSta - orgSta + workPoint.X, (bEle - distvE) * vecscale + workPoint.Y, workPoint.Z);
                                    ePoint = new Point3d(bPoint.X, (elevMax - distvE) * vecscale + workPoint.Y, bPoint.Z);
                                    aLine = new DA.Line(bPoint, ePoint);
                                    aLine.ColorIndex = StartSta;
                                    aLine.Layer = LineExtensionLineLayer;
                                    wd.Geometry.Draw(aLine);
                                    aLine.Dispose();

                                    aText = new CMText();
                                    aText.Color = (ushort)StartSta;
                                    aText.LayerName = LineExtensionLineLayer;

                                    aText.Align = 9;
                                    aText.Angle = 90;
                                    aText.TextString = sokudenview(getAheadSta(bSta, ref GdnStations));
                                    aText.TextHeight = processscale(textHeight);
                                    tPoint = new Point3d(bPoint.X - processscale(1.0), ePoint.Y - processscale(1.0), bPoint.Z);
                                    aText.Location = tPoint;
                                    aText.Create(wd);

                                    //-------------
                                    bPoint = new Point3d(eSta - orgSta + workPoint.X, (elevMax - distvE) * vecscale + workPoint.Y, workPoint.Z);
                                    aLine = new DA.Line(bPoint, ePoint);
                                    aLine.ColorIndex = StartSta;
                                    aLine.Layer = LineExtensionLineLayer;
                                    wd.Geometry.Draw(aLine);
                                    aLine.Dispose();

                                    aText = new CMText();
                                    aText.Color = (ushort)StartSta;
                                    aText.LayerName = LineExtensionLineLayer;

                                    aText.Align = 8;
                                    aText.TextString = string.Format("VCL={0:0.000}m", eSta - bSta);
                                    aText.TextHeight = processscale(textHeight);
                                    tPoint = new Point3d((bPoint.X + ePoint.X) / 2, ePoint.Y + processscale(1.0), bPoint.Z);
                                    aText.Location = tPoint;
                                    aText.Create(wd);

                                    aText = new CMText();
                                    aText.Color = (ushort)StartSta;
                                    aText.LayerName = LineExtensionLineLayer;

                                    aText.Align = 2;
                                    aText.TextString = string.Format("VCR={0:0.000}m", vRadi);
                                    aText.TextHeight = processscale(textHeight);
                                    tPoint = new Point3d((bPoint.X + ePoint.X) / 2.0, ePoint.Y - processscale(1.0), bPoint.Z);
                                    aText.Location = tPoint;
                                    aText.Create(wd);


                                    // This is the closing leader from the base line down to eEle
                                    // at the curve end, with its station text to the right and
                                    // below the base line.
                                    ePoint = new Point3d(bPoint.X, (eEle - distvE) * vecscale + workPoint.Y, bPoint.Z);
                                    aLine = new DA.Line(bPoint, ePoint);
                                    aLine.ColorIndex = StartSta;
                                    aLine.Layer = LineExtensionLineLayer;
                                    wd.Geometry.Draw(aLine);
                                    aLine.Dispose();

                                    aText = new CMText();
                                    aText.Color = (ushort)StartSta;
                                    aText.LayerName = LineExtensionLineLayer;

                                    aText.Align = 3;
                                    aText.Angle = 90;
                                    aText.TextString = sokudenview(getAheadSta(eSta - 0, ref GdnStations));
                                    aText.TextHeight = processscale(textHeight);
                                    tPoint = new Point3d(bPoint.X + processscale(1.0), bPoint.Y - processscale(1.0), bPoint.Z);
                                    aText.Location = tPoint;
                                    aText.Create(wd);

                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// With isflg true the station is returned as given. Otherwise the result matches
        /// getBackSta1 without the flag. gStaes is passed by ref but never reassigned.
        /// </summary>
        private double getBackSta1(double sta, ref IAeccStationEquations gStaes, bool isflg)
        {
            if (isflg == true)
            {
                return sta;
            }
            else
            {
                if (gStaes != null)
                {
                    int Cn = 0;
                    int i = 0;
                    Cn = gStaes.Count;
                    if (Cn == 0)
                    {
                        return sta;
                    }

                    i = 0;
                    for (; i < Cn; i++)
                    {
                        AeccStationEquation aStaeq = gStaes.Item(i);
                        AeccStationEquationType aType = aStaeq.Type;
                        double aStaAhead = 0, aStaBack = 0;
                        aStaAhead = aStaeq.StationAhead;
                        aStaBack = aStaeq.StationBack;
                        double araStaBack = aStaeq.RawStationBack;

                        // A station below the first equation's raw back station comes back
                        // unchanged before any segment is tested.
                        if (i == 0 && sta < araStaBack)
                        {
                            return sta;
                        }

                        // Each equation except the last owns a segment from its StationAhead to
                        // the next equation's StationBack. The last equation's segment is
                        // open-ended.
                        if (i < Cn - 1)
                        {
                            double nStaBack = 0;
                            nStaBack = gStaes.Item(i + 1).StationBack;

                            // For increasing stations, raw = RawStationBack + (sta -
                            // StationAhead). With a single equation whose raw back station is 500
                            // and ahead station is 1000, sta 1120 gives 620. Decreasing stations
                            // count down, so the offset is StationAhead - sta instead.
                            if (aType == AeccStationEquationType.aeccIncreasing)
                            {
                                if (sta >= aStaAhead && sta <= nStaBack)
                                {
                                    return araStaBack + sta - aStaAhead;
                                }
                            }
                            else
                            {
                                if (sta <= aStaAhead && sta >= nStaBack)
                                {
                                    return araStaBack + aStaAhead - sta;
                                }
                            }
                        }
                        else//一番最後
                        {
                            if (aType == AeccStationEquationType.aeccIncreasing)
                            {
                                if (sta >= aStaAhead)
                                {
                                    return araStaBack + sta - aStaAhead;
                                }
                            }
                            else
                            {
                                if (sta <= aStaAhead)
                                {
                                    return araStaBack + aStaAhead - sta;
                                }
                            }
                        }
                    }

                    // A station that falls in no segment is returned unchanged.
                    return sta;
                }

                return sta;
            }

        }

        /// <summary>
        /// Converts an equation station into a raw station by finding the equation segment that
        /// contains it. With a null collection, no equations or no matching segment, the input is
        /// returned unchanged. Only the early return on the first equation sets it apart from
        /// getBackSta.
        /// </summary>
        private double getBackSta1(double sta, ref IAeccStationEquations gStaes)
        {
            {
                if (gStaes != null)
                {
                    int Cn = 0;
                    int i = 0;
                    Cn = gStaes.Count;
                    if (Cn == 0)
                    {
                        return sta;
                    }

                    i = 0;
                    for (; i < Cn; i++)
                    {
                        AeccStationEquation aStaeq = gStaes.Item(i);
                        AeccStationEquationType aType = aStaeq.Type;
                        double aStaAhead = 0, aStaBack = 0;
                        aStaAhead = aStaeq.StationAhead;
                        aStaBack = aStaeq.StationBack;
                        double araStaBack = aStaeq.RawStationBack;

                        if (i == 0 && sta < araStaBack)
                        {
                            return sta;
                        }

                        if (i < Cn - 1)
                        {
                            double nStaBack = 0;
                            nStaBack = gStaes.Item(i + 1).StationBack;

                            if (aType == AeccStationEquationType.aeccIncreasing)
                            {
                                if (sta >= aStaAhead && sta <= nStaBack)
                                {
                                    return araStaBack + sta - aStaAhead;
                                }
                            }
                            else
                            {
                                // In a decreasing segment, stations run from StationAhead down to
                                // the next StationBack. With ahead 1000 and next back 900, sta 950
                                // gives RawStationBack + 50.
                                if (sta <= aStaAhead && sta >= nStaBack)
                                {
                                    return araStaBack + aStaAhead - sta;
                                }
                            }
                        }
                        else//一番最後
                        {
                            if (aType == AeccStationEquationType.aeccIncreasing)
                            {
                                if (sta >= aStaAhead)
                                {
                                    return araStaBack + sta - aStaAhead;
                                }
                            }
                            else
                            {
                                if (sta <= aStaAhead)
                                {
                                    return araStaBack + aStaAhead - sta;
                                }
                            }
                        }
                    }

                    return sta;
                }

                return sta;
            }

        }

        /// <summary>
        /// Runs the same segment search as getBackSta1 but without the test against the first raw
        /// back station. A station below that point is therefore returned unchanged only when it
        /// also fits no segment.
        /// </summary>
        private double getBackSta(double sta, ref IAeccStationEquations gStaes)
        {
            if (gStaes != null)
            {
                int Cn = 0;
                int i = 0;
                Cn = gStaes.Count;
                if (Cn == 0)
                {
                    return sta;
                }

                i = 0;
                for (; i < Cn; i++)
                {
                    AeccStationEquation aStaeq = gStaes.Item(i);
                    AeccStationEquationType aType = aStaeq.Type;
                    double aStaAhead = 0, aStaBack = 0;
                    aStaAhead = aStaeq.StationAhead;
                    aStaBack = aStaeq.StationBack;
                    double araStaBack = aStaeq.RawStationBack;

                    if (i < Cn - 1)
                    {
                        double nStaBack = 0;
                        nStaBack = gStaes.Item(i + 1).StationBack;

                        if (aType == AeccStationEquationType.aeccIncreasing)
                        {
                            if (sta >= aStaAhead && sta <= nStaBack)
                            {
                                return araStaBack + sta - aStaAhead;
                            }
                        }
                        else
                        {
                            if (sta <= aStaAhead && sta >= nStaBack)
                            {
                                return araStaBack + aStaAhead - sta;
                            }
                        }
                    }
                    else//一番最後
                    {
                        if (aType == AeccStationEquationType.aeccIncreasing)
                        {
                            if (sta >= aStaAhead)
                            {
                                return araStaBack + sta - aStaAhead;
                            }
                        }
                        else
                        {
                            if (sta <= aStaAhead)
                            {
                                return araStaBack + aStaAhead - sta;
                            }
                        }
                    }
                }

                return sta;
            }

            return sta;
        }

        /// <summary>
        /// With isflg true sta is returned untouched; otherwise the method behaves like the
        /// two-argument getBackSta.
        /// </summary>
        private double getBackSta(double sta, ref IAeccStationEquations gStaes, bool isflg)
        {
            if (isflg == true)
            {
                return sta;
            }
            else
            {
                if (gStaes != null)
                {
                    int Cn = 0;
                    int i = 0;
                    Cn = gStaes.Count;
                    if (Cn == 0)
                    {
                        return sta;
                    }

                    i = 0;
                    for (; i < Cn; i++)
                    {
                        AeccStationEquation aStaeq = gStaes.Item(i);
                        AeccStationEquationType aType = aStaeq.Type;
                        double aStaAhead = 0, aStaBack = 0;
                        aStaAhead = aStaeq.StationAhead;
                        aStaBack = aStaeq.StationBack;
                        double araStaBack = aStaeq.RawStationBack;

                        if (i < Cn - 1)
                        {
                            double nStaBack = 0;
                            nStaBack = gStaes.Item(i + 1).StationBack;

                            if (aType == AeccStationEquationType.aeccIncreasing)
                            {
                                if (sta >= aStaAhead && sta <= nStaBack)
                                {
                                    return araStaBack + sta - aStaAhead;
                                }
                            }
                            else
                            {
                                if (sta <= aStaAhead && sta >= nStaBack)
                                {
                                    return araStaBack + aStaAhead - sta;
                                }
                            }
                        }
                        else//一番最後
                        {
                            if (aType == AeccStationEquationType.aeccIncreasing)
                            {
                                if (sta >= aStaAhead)
                                {
                                    return araStaBack + sta - aStaAhead;
                                }
                            }
                            else
                            {
                                if (sta <= aStaAhead)
                                {
                                    return araStaBack + aStaAhead - sta;
                                }
                            }
                        }
                    }

                    return sta;
                }

                return sta;
            }
        }

        /// <summary>
        /// Returns true when either the crest or the sag label set of the override holds a label
        /// whose style IsCustomDraw_ProfileLabelSet matches. Both sets are checked every time,
        /// because each result is stored before the two are combined.
        /// </summary>
        private bool IsCustomDraw_LabelSet(IAeccProfileOverride pProfileOver)
        {
            bool fResults = false;
            AeccProfileLabelSet cLabelSet = pProfileOver.LabelSet;
            IAeccLabelSet arCrestLabels = cLabelSet.CrestCurvesLabelSet;
            IAeccLabelSet arSagLabels = cLabelSet.SagCurvesLabelSet;

            Boolean CrestFlg = IsCustomDraw_ProfileLabelSet(arCrestLabels);
            fResults = IsCustomDraw_ProfileLabelSet(arSagLabels);

            Boolean flg = CrestFlg || fResults;

            return flg;
        }

        /// <summary>
        /// Scans the labels in order and stops at the first whose upper-cased style name equals one
        /// of four fixed names. An empty set returns false, and upper-casing lets the Latin
        /// prefixes match in any case.
        /// </summary>
        private bool IsCustomDraw_ProfileLabelSet(IAeccLabelSet pLabelSet)
        {
            int Cn = 0;
            Cn = pLabelSet.Count;
            for (int i = 0; i < Cn; i++)
            {
                AeccLabelStyle aStyle = pLabelSet.Item(i).Style;
                string StyleName = aStyle.Name;
                //-------------------------
                if (StyleName.ToUpper().CompareTo("JH_2009縦断曲線ラベル") == 0 ||
                    StyleName.ToUpper().CompareTo("NEXCO_2009縦断曲線ラベル") == 0 ||
                    StyleName.ToUpper().CompareTo("MLIT_2009縦断曲線ラベル") == 0 ||
                    StyleName.ToUpper().CompareTo("HRDB_2009縦断曲線ラベル") == 0)
                {
                    return true;
                }
            }

            return false;
        }
        /// <summary>
        /// When staview is 0, formats a station as a count of majorval units, a plus sign and the
        /// remainder with three decimals, prefixed by stapre. When staview is 1, it gives a plain
        /// four-decimal number. Any other staview gives an empty string.
        /// </summary>
        private string sokudenview(double sta)
        {
            string aSource = string.Empty;
            int i = 0;
            // Leaves i one past the number of whole majorval units in |sta|. With majorval 100 and
            // sta 1234.5, i stops at 13, giving "12+34.500". The 0.00001 slack lets a value a hair
            // below a multiple count as reaching it.
            for (; i * majorval <= Math.Abs(sta) + 0.00001; i++) ;

            if (staview == 0)
            {
                if (sta > 0)
                {
                    aSource = string.Format("{0}+{1:0.000}", i - 1, sta - (i - 1) * majorval);
                    return stapre + aSource;
                }
                else
                {
                    if (sta == 0)
                    {
                        // Zero gets its own fixed text, without stapre.
                        return "0+00";
                    }

                    // A negative station is split by its absolute value. With majorval 100, -150
                    // yields "1+50.000" after stapre, the same digits as +150.
                    aSource = string.Format("{0}+{1:0.000}", i - 1, Math.Abs(Math.Abs(sta) - (i - 1) * majorval));
                    return stapre + aSource;
                }
            }
            else
                if (staview == 1)
            {
                aSource = string.Format("{0:0.0000}", sta);
                return aSource;
            }

            return aSource;

        }

        //--------------------(杭ロケーションは起点でみる）
        private double getAheadSta(double sta, ref IAeccStationEquations gStaes)
        {
            // Maps a raw station back to an equation station. Each equation's segment runs from
            // its RawStationBack to the next equation's RawStationBack, and a raw station inside
            // it becomes StationAhead plus its offset, added for increasing equations and
            // subtracted for decreasing ones. With raw back 500 and ahead 1000, raw 620 becomes
            // 1120, which getBackSta turns back into 620. A null collection, no equations or a
            // station that fits no segment returns sta unchanged.
            if (gStaes != null)
            {
                int Cn = 0;
                int i;
                Cn = gStaes.Count;
                if (Cn == 0)
                {
                    return sta;
                }

                i = 0;
                for (; i < Cn; i++)
                {
                    AeccStationEquation aStaeq = gStaes.Item(i);
                    AeccStationEquationType aType = aStaeq.Type;
                    double aStaAhead = 0, aStaBack = 0;
                    aStaAhead = aStaeq.StationAhead;
                    aStaBack = aStaeq.StationBack;
                    double araStaBack = aStaeq.RawStationBack;

                    if (i < Cn - 1)
                    {
                        double nStaBack = 0;
                        nStaBack = gStaes.Item(i + 1).RawStationBack;

                        if (aType == AeccStationEquationType.aeccIncreasing)
                        {
                            if (sta >= araStaBack && sta <= nStaBack)
                            {
                                return aStaAhead + sta - araStaBack;
                            }
                        }
                        else
                        {
                            if (sta >= araStaBack && sta <= nStaBack)
                            {
                                return aStaAhead + araStaBack - sta;
                            }
                        }
                    }
                    else//一番最後
                    {
                        if (aType == AeccStationEquationType.aeccIncreasing)
                        {
                            if (sta >= araStaBack)
                            {
                                return aStaAhead + sta - araStaBack;
                            }
                        }
                        else
                        {
                            if (sta >= araStaBack)
                            {
                                return aStaAhead + araStaBack - sta;
                            }
                        }
                    }
                }

                return sta;
            }

            return sta;
        }
    }
}
