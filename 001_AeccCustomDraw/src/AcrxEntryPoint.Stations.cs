/*
 * Builds the station lists that the custom profile-view drawing uses and turns stations into band
 * text, as part of a partial DrawableOverrule class. getAllStation reads alignment stations
 * through the Civil 3D COM interfaces and merges in finished-ground profile stations. It then
 * pairs each raw station with its displayed station after station equations, inserting through the
 * binary searches so every list stays sorted, with getChangedSta and getNextSta doing the mapping.
 * The formatting methods read the class fields majorval, staview, stapre and dbstrForm.
 * GetInterface finds the COM objects behind a .NET ProfileView, and ExplodeCommandCheck redraws a
 * marker from state kept on the shared MyPlugin.acrxEntryPoint instance.
 */
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Geometry;
using Entity = Autodesk.AutoCAD.DatabaseServices.Entity;
using Line = Autodesk.AutoCAD.DatabaseServices.Line;
using Transaction = Autodesk.AutoCAD.DatabaseServices.Transaction;
using Autodesk.AutoCAD.Colors;
using AEC = Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.DatabaseServices;
using AeccCustomDraw.Common;
using System.Runtime.InteropServices.ComTypes;

using Autodesk.AutoCAD;
using Microsoft.Win32.SafeHandles;
using Autodesk.Civil.DatabaseServices.Styles;
using Autodesk.Civil.ApplicationServices;


using Autodesk.AECC.Interop.UiLand;
using Autodesk.AECC.Interop.Land;
using System.Runtime;

using Autodesk.AutoCAD.ApplicationServices.Core;

using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using Document = Autodesk.AutoCAD.ApplicationServices.Document;

namespace AeccCustomDraw
{
    /// <summary>
    /// 自定义绘图
    /// </summary>
    public partial class AcrxEntryPoint : DrawableOverrule
    {
        /// <summary>
        /// One station as drawn in a band: oldval is the raw station measured along the alignment,
        /// newval is the station shown after station equations are applied; getAllStation keeps
        /// lists of these ordered by oldval.
        /// </summary>
        struct STAPRO
        {
            public int type;
            public double oldval;
            public double newval;
            /// <summary>
            /// The -1 default for type takes effect only through this constructor when called with
            /// arguments; new STAPRO() with no arguments, as getAllStation uses it, zero-fills
            /// every field, so type is 0 there.
            /// </summary>
            public STAPRO(int _type = -1, double _old = 0, double _newval = 0)
            {
                this.type = _type;
                oldval = _old;
                newval = _newval;
            }
        }
        /// <summary>
        /// 获得断链处理后的桩号集合
        /// </summary>
        /// <param name="profileView">纵断图</param>
        /// <param name="staarray">标记线桩号集合</param>
        /// <param name="staproarr">断链处理后的桩号集合</param>
        private void getAllStation(IAeccProfileView profileView, IAeccProfile pProfile1, IAeccProfile pProfile2, ref List<double> staarray, ref List<double> statsarray, ref List<STAPRO> staproarr)
        {
            // Fills three lists from scratch: staarray with every alignment station plus
            // ground-profile stations, statsarray with ground-profile stations only, and staproarr
            // with raw/displayed pairs. When the alignment has no station equations, staproarr is
            // simply staarray with each value paired to itself.
            IAeccProfileView tmpPV = profileView;
            IAeccProfilePVIs tmpPvs;
            IAeccAlignmentStations tmpSpars;
            IAeccAlignment objAxis;
            IAeccProfile objProfileLY = null;
            double tmpSta = 0;
            int tmpAllCnt = 0;
            int tmpStaType = 0;
            // The alignment is the profile view's parent; its stations are requested at the
            // class-field intervals majorval and minorval, which also drive the fill steps further
            // down.
            objAxis = tmpPV.Parent;
            tmpSpars = objAxis.GetStations(AeccStationType.aeccAll, majorval, minorval);
            tmpAllCnt = tmpSpars.Count;
            // The ref lists are cleared so a call never appends to a previous result; statsarray
            // therefore ends up holding only what the ground-profile block below inserts.
            staarray.Clear();
            statsarray.Clear();
            staproarr.Clear();
            IAeccStationEquations tmpStaEquS = objAxis.StationEquations;
            int tmpCnt = 0;
            tmpCnt = tmpStaEquS.Count;
            double prevTmpsta = 0;
            double tmp1 = 0;
            double tmp2 = 0;
            tmpStaType = 0;
            for (int i = 0; i < tmpAllCnt; i++)
            {
                AeccAlignmentStation tmpStar = tmpSpars.Item(i);
                tmpSta = 0;
                tmpSta = tmpStar.Station;
                // Consecutive stations within 0.0001 of each other collapse to the first, e.g.
                // 100.00000 followed by 100.00005 keeps only 100.00000; only neighbours are
                // compared, so a repeat that is not adjacent stays in the list.
                if (i == 0 || (i > 0 && Math.Abs(prevTmpsta - tmpSta) > 0.0001))
                {
                    staarray.Add(tmpSta);
                    prevTmpsta = tmpSta;
                }
            }
            bool blProfile = false;
            // Picks the finished-ground profile: pProfile1 if it is one, otherwise pProfile2.
            // pProfile2 is looked at only when pProfile1 is not null, and with neither matching
            // the whole ground block is skipped.
            if (pProfile1 != null)
            {
                if (pProfile1.Type == AeccProfileType.aeccFinishedGround)
                {
                    objProfileLY = pProfile1;
                    blProfile = true;
                }
                else
                {
                    if (pProfile2 != null && pProfile2.Type == AeccProfileType.aeccFinishedGround)
                    {
                        objProfileLY = pProfile2;
                        blProfile = true;
                    }
                }
            }
            int tmpPos = 0;
            double tmpGroundStart = 0;
            double tmpGroundEnd = 0;
            if (blProfile)
            {
                tmpGroundStart = objProfileLY.StartingStation;
                tmpGroundEnd = objProfileLY.EndingStation;
                tmpPvs = objProfileLY.PVIs;
                int tmpPVICnt = tmpPvs.Count;
                // SearchSokuDen returns -1 on a miss and sets tmpPos to the sorted insertion
                // index, so Insert at tmpPos keeps staarray ascending without adding a value
                // already present within 0.00001; e.g. ground start 35 in [0, 20, 40] goes in at
                // index 2.
                if (SearchSokuDen(ref staarray, tmpGroundStart, ref tmpPos) == -1)
                {
                    staarray.Insert(tmpPos, tmpGroundStart);
                }
                if (SearchSokuDen(ref staarray, tmpGroundEnd, ref tmpPos) == -1)
                {
                    staarray.Insert(tmpPos, tmpGroundEnd);
                }

                // statsarray receives the same two ground ends; it starts empty after the clear
                // above, so the start station lands at index 0 and the end station after it.
                if (SearchSokuDen1(ref statsarray, tmpGroundStart, ref tmpPos) == -1)
                {
                    statsarray.Insert(tmpPos, tmpGroundStart);
                }
                if (SearchSokuDen1(ref statsarray, tmpGroundEnd, ref tmpPos) == -1)
                {
                    statsarray.Insert(tmpPos, tmpGroundEnd);
                }
                for (int j = 0; j < tmpPVICnt; j++)
                {
                    IAeccProfilePVICurve tmpCurve;
                    AeccProfilePVICurveType tmpcvtype;
                    IAeccProfilePVI tmpPVI = tmpPvs.Item(j);
                    // Only PVIs that carry a vertical curve are used here; a plain PVI adds no
                    // station to either list.
                    if (tmpPVI is IAeccProfilePVICurve)
                    {
                        double tmpSt = 0;
                        double tmpEd = 0;
                        tmpCurve = (IAeccProfilePVICurve)tmpPVI;
                        if (tmpCurve != null)
                        {
                            tmpcvtype = tmpCurve.EntityType;
                            // For the three handled curve kinds tmpEd receives the curve's begin
                            // station and tmpSt its end station; any other curve kind leaves
                            // through continue before its PVI station is inserted.
                            if (tmpcvtype == AeccProfilePVICurveType.aeccParabola)
                            {
                                IAeccProfilePVICurveParabolic pCrv = (IAeccProfilePVICurveParabolic)tmpCurve;
                                tmpEd = pCrv.BeginStation;
                                tmpSt = pCrv.EndStation;
                            }
                            else if (tmpcvtype == AeccProfilePVICurveType.aeccProfileArc)
                            {
                                IAeccProfilePVICurveCircular pCrv = (IAeccProfilePVICurveCircular)tmpCurve;
                                tmpEd = pCrv.BeginStation;
                                tmpSt = pCrv.EndStation;
                            }
                            else if (tmpcvtype == AeccProfilePVICurveType.aeccAsymmetric)
                            {
                                IAeccProfilePVICurveAsymmetric pCrv = (IAeccProfilePVICurveAsymmetric)tmpCurve;
                                tmpEd = pCrv.BeginStation;
                                tmpSt = pCrv.EndStation;
                            }
                            else
                            {
                                continue;
                            }
                        }
                        // Each handled curve contributes up to three stations to both lists, the
                        // PVI station and the curve's begin and end, each inserted in sorted
                        // position only if not already there.
                        double pCurveSta = tmpPVI.Station;
                        if (SearchSokuDen(ref staarray, pCurveSta, ref tmpPos) == -1)
                        {
                            staarray.Insert(tmpPos, pCurveSta);
                        }

                        if (tmpCurve != null)
                        {
                            if (SearchSokuDen(ref staarray, tmpEd, ref tmpPos) == -1)
                            {
                                staarray.Insert(tmpPos, tmpEd);
                            }
                            if (SearchSokuDen(ref staarray, tmpSt, ref tmpPos) == -1)
                            {
                                staarray.Insert(tmpPos, tmpSt);
                            }
                        }
                        if (SearchSokuDen1(ref statsarray, pCurveSta, ref tmpPos) == -1)
                        {
                            statsarray.Insert(tmpPos, pCurveSta);
                        }

                        if (tmpCurve != null)
                        {
                            if (SearchSokuDen1(ref statsarray, tmpEd, ref tmpPos) == -1)
                            {
                                statsarray.Insert(tmpPos, tmpEd);
                            }
                            if (SearchSokuDen1(ref statsarray, tmpSt, ref tmpPos) == -1)
                            {
                                statsarray.Insert(tmpPos, tmpSt);
                            }
                        }

                    }
                }

            }
            // With station equations, staproarr is built in stages: an unchanged prefix, extra
            // alignment stations, ground stations, equation points with fill stations, then a
            // correction pass that recomputes displayed values by equation.
            if (tmpCnt > 0)//有断链
            {
                IAeccAlignmentStations tmpMajorSpars;
                IAeccAlignmentStations tmpminorSpars;
                IAeccAlignmentStations tmptmpequalSpars;
                List<double> tmpMajorStars;
                List<double> tmpminorStars;
                List<double> tmptmpequalStars;
                tmpMajorStars = new List<double>();
                tmpminorStars = new List<double>();
                tmptmpequalStars = new List<double>();
                int allmcnt = 0;
                tmpSta = 0;
                // Major and minor station values are gathered into their own lists alongside the
                // equation stations gathered below.
                tmpMajorSpars = objAxis.GetStations(AeccStationType.aeccMajor, majorval, minorval);
                allmcnt = tmpMajorSpars.Count;
                tmpSta = 0;
                for (int i = 0; i < allmcnt; i++)
                {
                    AeccAlignmentStation tmpStar = tmpMajorSpars.Item(i);
                    tmpSta = 0;
                    tmpSta = tmpStar.Station;
                    tmpMajorStars.Add(tmpSta);
                }
                tmpminorSpars = objAxis.GetStations(AeccStationType.aeccMinor, majorval, minorval);
                allmcnt = tmpminorSpars.Count;
                tmpSta = 0;
                for (int i = 0; i < allmcnt; i++)
                {
                    AeccAlignmentStation tmpStar = tmpminorSpars.Item(i);
                    tmpSta = 0;
                    tmpSta = tmpStar.Station;
                    tmpminorStars.Add(tmpSta);
                }
                // Equation stations are collected so the scan below can exclude them with
                // SearchSokuDenArr, whose binary search treats tmptmpequalStars as ascending.
                tmptmpequalSpars = objAxis.GetStations(AeccStationType.aeccEquation, majorval, minorval);
                allmcnt = tmptmpequalSpars.Count;
                tmpSta = 0;
                for (int i = 0; i < allmcnt; i++)
                {
                    AeccAlignmentStation tmpStar = tmptmpequalSpars.Item(i);
                    tmpSta = 0;
                    tmpSta = tmpStar.Station;
                    tmptmpequalStars.Add(tmpSta);
                }
                double endsta = 0;
                double staBack = 0;
                double tmpSta1 = 0;
                double tmpSta2 = 0;
                // endsta bounds the fill after the last equation and is itself added as the final
                // entry.
                endsta = objAxis.EndingStation;
                staBack = objAxis.StartingStation;
                tmpSta = 0;


                // tmpSta becomes the raw station where the first equation takes effect; stations
                // before it need no mapping.
                tmpSta = tmpStaEquS.Item(0).RawStationBack;//断链的第一段的原始里程 
                // Copies the staarray prefix below the first equation as pairs whose newval equals
                // oldval; e.g. with the first raw back at 500, stations 0, 20 and 480 are copied
                // and the loop stops at the first value of 500 or more.
                for (int i = 0; i < staarray.Count; i++)
                {
                    if (staarray[i] >= tmpSta)
                    {
                        break;
                    }
                    STAPRO tmpsarpro;
                    tmpsarpro = new STAPRO();
                    tmpsarpro.oldval = staarray[i];
                    tmpsarpro.newval = staarray[i];
                    staproarr.Add(tmpsarpro);
                }
                // Past the first equation, adds alignment stations that are not major, minor or
                // equation stations, with identity values for now; these are appended in
                // GetStations order, and the correction pass below rewrites the newval of entries
                // lying past an equation's raw back.
                for (int i = 0; i < tmpAllCnt; i++)
                {
                    AeccAlignmentStation tmpStar = tmpSpars.Item(i);
                    double tmpAllSta = 0;
                    tmpAllSta = tmpStar.Station;
                    AeccStationType pType = tmpStar.Type;
                    if (tmpAllSta > tmpSta &&
                        SearchSokuDenArr(ref tmptmpequalStars, tmpAllSta, ref tmpPos) == -1 &&
                        pType != AeccStationType.aeccMajor &&
                        pType != AeccStationType.aeccMinor
                        )
                    {
                        STAPRO tmpsarpro;
                        tmpsarpro = new STAPRO();
                        tmpsarpro.oldval = tmpAllSta;
                        tmpsarpro.newval = tmpAllSta;
                        staproarr.Add(tmpsarpro);
                    }
                }
                //对整数里程桩号和规则里程桩号进行处理
                for (int i = 0; i < statsarray.Count; i++)
                {
                    // Ground-profile stations past the first equation get their displayed value
                    // from getChangedSta and are inserted by raw station unless an entry with that
                    // raw station already exists.
                    if (statsarray[i] > tmpSta)
                    {
                        STAPRO tmplStaPro;
                        tmplStaPro = new STAPRO();
                        tmplStaPro.oldval = statsarray[i];
                        tmplStaPro.newval = getChangedSta(statsarray[i], ref tmpStaEquS);
                        if (SearchSokuDenPro(ref staproarr, statsarray[i], ref tmpPos) == -1)
                        {
                            staproarr.Insert(tmpPos, tmplStaPro);
                        }
                    }
                }

                // For each equation, adds the equation point itself, raw back mapped to station
                // ahead, then one entry every minorval of raw distance up to the next equation's
                // raw back; e.g. raw back 1000, ahead 1200, minorval 20, next raw back 1100 adds
                // raw 1020 to 1080 with newval 1220 to 1280 when the next equation is increasing.
                for (int i = 0; i < tmpCnt; i++)
                {
                    IAeccStationEquation tmpStaequ = tmpStaEquS.Item(i);
                    AeccStationEquationType tmptype = tmpStaequ.Type;
                    tmp1 = tmp2 = 0;
                    prevTmpsta = tmpStaequ.StationBack;
                    tmp1 = tmpStaequ.StationAhead;
                    tmp2 = tmpStaequ.RawStationBack;
                    STAPRO tmplStaPro;
                    tmplStaPro = new STAPRO();
                    tmplStaPro.oldval = tmp2;
                    tmplStaPro.newval = tmp1;
                    // An existing entry at the same raw station wins; the equation point is not
                    // inserted over it.
                    if (SearchSokuDenPro(ref staproarr, tmp2, ref tmpPos) == -1)
                    {
                        staproarr.Insert(tmpPos, tmplStaPro);
                    }
                    if (i < tmpCnt - 1)
                    {
                        double tmp3 = 0;
                        IAeccStationEquation tmpNext = tmpStaEquS.Item(i + 1);
                        AeccStationEquationType tmptype1 = tmpNext.Type;
                        tmp3 = tmpNext.RawStationBack;
                        double tmptmp1 = tmp1;
                        // The newval stored in these fill loops is provisional: the correction
                        // pass below recomputes it from this equation's own type for every entry
                        // strictly between the two raw backs.
                        if (tmptype1 == AeccStationEquationType.aeccIncreasing)
                        {
                            tmp2 += minorval;
                            while (tmp2 < tmp3)
                            {
                                STAPRO tmplStaPro1;
                                tmplStaPro1 = new STAPRO();
                                tmplStaPro1.oldval = tmp2;
                                tmptmp1 += minorval;
                                tmplStaPro1.newval = tmptmp1;
                                if (SearchSokuDenPro(ref staproarr, tmp2, ref tmpPos) == -1)
                                {
                                    staproarr.Insert(tmpPos, tmplStaPro1);
                                }
                                tmp2 += minorval;
                            }
                        }
                        else
                        {
                            tmp2 += minorval;
                            while (tmp2 < tmp3)
                            {
                                STAPRO tmplStaPro1;
                                tmplStaPro1 = new STAPRO();
                                tmplStaPro1.oldval = tmp2;
                                tmptmp1 -= minorval;
                                tmplStaPro1.newval = tmptmp1;
                                if (SearchSokuDenPro(ref staproarr, tmp2, ref tmpPos) == -1)
                                {
                                    staproarr.Insert(tmpPos, tmplStaPro1);
                                }
                                tmp2 += minorval;
                            }
                        }
                    }
                    else
                    {
                        // After the last equation the fill runs up to the alignment's ending
                        // station instead of a next raw back.
                        tmpSta1 = 0;
                        tmpSta2 = 0;
                        tmpSta1 = endsta;
                        tmpSta2 = tmp1;
                        if (tmptype == AeccStationEquationType.aeccIncreasing)
                        {
                            // The first step is the distance from the station ahead to the next
                            // minorval multiple, so later entries sit on round displayed values;
                            // e.g. ahead 1203.5, minorval 20, increasing gives getNextSta 1220, a
                            // first step of 16.5, then steps of 20 in raw station.
                            tmp2 += Math.Abs(getNextSta(majorval, minorval, tmp1, tmptype) - tmp1);
                            while (tmp2 < tmpSta1)
                            {
                                STAPRO tmplStaPro1;
                                tmplStaPro1 = new STAPRO();
                                tmplStaPro1.oldval = tmp2;
                                tmpSta2 += minorval;
                                tmplStaPro1.newval = tmpSta2;
                                if (SearchSokuDenPro(ref staproarr, tmp2, ref tmpPos) == -1)
                                {
                                    staproarr.Insert(tmpPos, tmplStaPro1);
                                }
                                tmp2 += minorval;
                            }
                        }
                        else
                        {
                            tmp2 += Math.Abs(getNextSta(majorval, minorval, tmp1, tmptype) - tmp1);
                            while (tmp2 < tmpSta1)
                            {
                                STAPRO tmplStaPro1;
                                tmplStaPro1 = new STAPRO();
                                tmplStaPro1.oldval = tmp2;
                                tmpSta2 -= minorval;
                                tmplStaPro1.newval = tmpSta2;
                                if (SearchSokuDenPro(ref staproarr, tmp2, ref tmpPos) == -1)
                                {
                                    staproarr.Insert(tmpPos, tmplStaPro1);
                                }
                                tmp2 += minorval;
                            }
                        }
                    }
                }
                //断链后剩余的桩号处理
                for (int i = 0; i < tmpCnt; i++)
                {
                    // Correction pass: each entry whose raw station lies strictly after this
                    // equation's raw back, and before the next one's, gets newval = ahead + (raw −
                    // raw back) when increasing or ahead − (raw − raw back) when decreasing; e.g.
                    // raw back 1000, ahead 1200, raw 1050 gives 1250 or 1150. Entries exactly at a
                    // raw back keep the value set earlier.
                    IAeccStationEquation tmpStaequ = tmpStaEquS.Item(i);
                    AeccStationEquationType tmptype = tmpStaequ.Type;
                    tmp1 = tmp2 = 0;
                    prevTmpsta = tmpStaequ.StationBack;
                    tmp1 = tmpStaequ.StationAhead;
                    tmp2 = tmpStaequ.RawStationBack;

                    for (int j = 0; j < staproarr.Count; j++)
                    {
                        if (i < tmpCnt - 1)
                        {
                            double ftmpSta = 0;
                            IAeccStationEquation tmpStaequ1 = tmpStaEquS.Item(i + 1);
                            ftmpSta = tmpStaequ1.RawStationBack;
                            if (staproarr[j].oldval > tmp2 && staproarr[j].oldval < ftmpSta)
                            {
                                STAPRO pTmpsta = staproarr[j];
                                if (tmptype == AeccStationEquationType.aeccIncreasing)
                                {
                                    pTmpsta.newval = tmp1 + staproarr[j].oldval - tmp2;
                                    staproarr[j] = pTmpsta;
                                }
                                else
                                {
                                    pTmpsta.newval = tmp1 - (staproarr[j].oldval - tmp2);
                                    staproarr[j] = pTmpsta;
                                }
                            }
                        }
                        else
                        {
                            // The last equation has no upper bound, so it applies to every entry
                            // beyond its raw back, including the fill up to endsta.
                            if (staproarr[j].oldval > tmp2)
                            {
                                STAPRO pTmpsta = staproarr[j];
                                if (tmptype == AeccStationEquationType.aeccIncreasing)
                                {
                                    pTmpsta.newval = tmp1 + staproarr[j].oldval - tmp2;
                                    staproarr[j] = pTmpsta;
                                }
                                else
                                {
                                    pTmpsta.newval = tmp1 - (staproarr[j].oldval - tmp2);
                                    staproarr[j] = pTmpsta;
                                }
                            }
                        }
                    }
                }
                // The alignment's ending station is mapped through the last equation in the same
                // way and added unless an entry at that raw station is already present.
                IAeccStationEquation tmpStaequl = tmpStaEquS.Item(tmpCnt - 1);
                AeccStationEquationType tmptypel = tmpStaequl.Type;
                tmp1 = tmp2 = 0;
                prevTmpsta = tmpStaequl.StationBack;
                tmp1 = tmpStaequl.StationAhead;
                tmp2 = tmpStaequl.RawStationBack;
                STAPRO tmplStaPro2;
                tmplStaPro2 = new STAPRO();
                tmplStaPro2.oldval = endsta;
                if (tmptypel == AeccStationEquationType.aeccIncreasing)
                {
                    tmplStaPro2.newval = tmp1 + endsta - tmp2;
                }
                else
                {
                    tmplStaPro2.newval = tmp1 - (endsta - tmp2);
                }
                if (SearchSokuDenPro(ref staproarr, endsta, ref tmpPos) == -1)
                {
                    staproarr.Insert(tmpPos, tmplStaPro2);
                }
            }
            else
            {
                // Without equations every station is displayed as its raw value.
                for (int i = 0; i < staarray.Count; i++)
                {
                    STAPRO tmplStaPro;
                    tmplStaPro = new STAPRO();
                    tmplStaPro.oldval = staarray[i];
                    tmplStaPro.newval = staarray[i];
                    staproarr.Add(tmplStaPro);
                }
            }

        }


        //折半查找码表，如有，返回在码表中的下标，如无返回-1
        private int SearchSokuDen(ref List<double> staarray, double key, ref int pos)
        {
            // Binary search over an ascending list with a 0.00001 tolerance; on a miss pos is set
            // to the index that keeps the order, and an empty list gives pos 0. E.g. [0, 20, 40]
            // with key 40.000005 finds index 2.
            int low, high, mid;
            low = 0; high = staarray.Count;
            while (low < high)
            {
                mid = (low + high) / 2;
                // The tolerance test runs before the ordering test, so a key within 0.00001 of an
                // element matches even when slightly smaller than it.
                if (Math.Abs(key - staarray[mid]) <= 0.00001)
                {
                    pos = mid;
                    return mid;
                }
                if (key < staarray[mid])
                {
                    high = mid;
                }
                else
                {
                    low = mid + 1;
                }
            }
            // On exit low is the count of elements smaller than key, which is the insertion index.
            pos = low;
            return -1;

        }

        //折半查找码表，如有，返回在码表中的下标，如无返回-1
        private int SearchSokuDen1(ref List<double> statsarray, double key, ref int pos)
        {
            // Same search as SearchSokuDen, applied to statsarray.
            int low, high, mid;
            low = 0; high = statsarray.Count;
            while (low < high)
            {
                mid = (low + high) / 2;
                if (Math.Abs(key - statsarray[mid]) <= 0.00001)
                {
                    pos = mid;
                    return mid;
                }
                if (key < statsarray[mid])
                {
                    high = mid;
                }
                else
                {
                    low = mid + 1;
                }
            }
            pos = low;
            return -1;

        }

        //折半查找码表，如有，返回在码表中的下标，如无返回-1
        private int SearchSokuDenArr(ref List<double> arr, double key, ref int pos)
        {
            // Same search again; getAllStation uses it only as a membership test on the equation
            // stations and ignores pos.
            int low, high, mid;
            low = 0; high = arr.Count;
            while (low < high)
            {
                mid = (low + high) / 2;
                if (Math.Abs(key - arr[mid]) <= 0.00001)
                {
                    pos = mid;
                    return mid;
                }
                if (key < arr[mid])
                {
                    high = mid;
                }
                else
                {
                    low = mid + 1;
                }
            }
            pos = low;
            return -1;

        }

        /// <summary>
        /// Converts a raw station to a displayed one by scanning the equations in order and
        /// applying the first whose range holds sta; a null or empty collection returns sta
        /// unchanged.
        /// </summary>
        private double getChangedSta(double sta, ref IAeccStationEquations gStaes)
        {
            if (gStaes != null)
            {
                int pCnt = 0;
                int j = 0;
                pCnt = gStaes.Count;
                if (pCnt == 0)
                {
                    return sta;
                }
                for (j = 0; j < pCnt; j++)
                {
                    IAeccStationEquation tmpStaequ = gStaes.Item(j);
                    AeccStationEquationType tmptype = tmpStaequ.Type;
                    double tmp1 = 0;
                    double tmp2 = 0;
                    double tmp3 = 0;
                    tmp1 = tmpStaequ.StationAhead;
                    tmp2 = tmpStaequ.StationBack;
                    tmp3 = tmpStaequ.RawStationBack;
                    // For any equation but the last, the range runs from its raw back to the next
                    // raw back, inclusive at both ends, so a station equal to the next raw back
                    // matches this earlier equation first.
                    if (j < pCnt - 1)
                    {
                        double ftmpSta = 0;
                        IAeccStationEquation tmpStaequ1 = gStaes.Item(j + 1);
                        ftmpSta = tmpStaequ1.RawStationBack;
                        // E.g. raw back 1000, ahead 1200, next raw back 1100: sta 1030 gives 1230
                        // when increasing and 1170 when decreasing.
                        if (tmptype == AeccStationEquationType.aeccIncreasing)
                        {
                            if (sta >= tmp3 && sta <= ftmpSta)
                            {
                                return tmp1 + sta - tmp3;
                            }
                        }
                        else
                        {
                            if (sta >= tmp3 && sta <= ftmpSta)
                            {
                                return tmp1 + tmp3 - sta;
                            }
                        }
                    }
                    else
                    {
                        if (tmptype == AeccStationEquationType.aeccIncreasing)
                        {
                            if (sta >= tmp3)
                            {
                                return tmp1 + sta - tmp3;
                            }
                        }
                        else
                        {
                            if (sta >= tmp3)
                            {
                                return tmp1 + tmp3 - sta;
                            }
                        }
                    }
                }
                // A station before the first equation's raw back matches no range and comes back
                // unchanged.
                return sta;
            }
            else
            {
                return sta;
            }


        }
        //折半查找码表，如有，返回在码表中的下标，如无返回-1
        private int SearchSokuDenPro(ref List<STAPRO> staproarr, double key, ref int pos)
        {
            // Same binary search keyed on oldval, so staproarr has to stay ascending by raw
            // station for the insertion index to be right.
            int low, high, mid;
            low = 0; high = staproarr.Count;
            while (low < high)
            {
                mid = (low + high) / 2;
                if (Math.Abs(key - staproarr[mid].oldval) <= 0.00001)
                {
                    pos = mid;
                    return mid;
                }
                if (key < staproarr[mid].oldval)
                {
                    high = mid;
                }
                else
                {
                    low = mid + 1;
                }
            }
            pos = low;
            return -1;

        }
        /// <summary>
        /// Returns the next minor-interval station from sta in the direction of the equation;
        /// getAllStation uses the gap to align the fill after the last equation.
        /// </summary>
        private double getNextSta(double pmaxjor, double pminor, double sta, AeccStationEquationType pStatps)
        {
            // A zero interval returns sta, which also keeps the divisions below from running with
            // a zero divisor.
            if (pmaxjor == 0 || pminor == 0)
            {
                return sta;
            }
            if (pStatps == AeccStationEquationType.aeccIncreasing)
            {
                // Rounds up to a multiple of pminor; e.g. sta 1203.5 with pminor 20 gives 1220,
                // while an exact multiple such as 1200 moves a full step to 1220. The equality
                // test compares doubles exactly.
                double tsta = Math.Ceiling((sta / pminor)) * pminor;
                if (tsta == sta)
                {
                    return sta + pminor;
                }
                else
                {
                    if (sta + pminor >= tsta)
                    {
                        return tsta;
                    }
                    else
                    {
                        return sta + pminor;
                    }
                }
            }
            else
            {
                // Decreasing mirror: sta 1203.5 rounds down to 1200, and an exact 1200 steps back
                // to 1180.
                double tsta = Math.Floor((sta / pminor)) * pminor;
                if (tsta == sta)
                {
                    return sta - pminor;
                }
                else
                {
                    if (sta - pminor <= tsta)
                    {
                        return tsta;
                    }
                    else
                    {
                        return sta - pminor;
                    }
                }
            }
        }
        /// <summary>
        /// 显示文本
        /// </summary>
        /// <param name="sta"></param>
        /// <returns></returns>
        private string sokudenbandview(double sta)
        {
            // Formats one station for a band according to staview, counting whole majorval units
            // in the station.
            string stabandView = string.Empty;
            int j = 0;
            bool Iscal = true;
            // On exit j − 1 is the number of whole majorval units in |sta| allowing 0.00001; e.g.
            // majorval 1000 and sta 3250 stop at j = 4, so j − 1 = 3. Iscal turns false when |sta|
            // lies on a multiple within that tolerance.
            for (j = 0; j * majorval <= Math.Abs(sta) + 0.00001; j++)
            {

                double olls = j * majorval;
                double jjsta = Math.Abs(sta);
                double errorval = Math.Abs(Math.Abs(sta) - j * majorval);
                if (Math.Abs(Math.Abs(sta) - j * majorval) <= 0.00001)
                {
                    Iscal = false;
                }
            }
            // Mode 0 shows an exact multiple as stapre followed by the count, e.g. 3000 gives
            // stapre + "3"; other stations show only the signed remainder, e.g. 3250 gives "+" and
            // 250 formatted by dbstrForm, with no stapre.
            if (staview == 0)//整数里程
            {
                if (!Iscal)
                {
                    if (sta >= 0)
                    {
                        stabandView = string.Format("{0}", j - 1);
                        return stapre + stabandView;
                    }
                    else
                    {
                        stabandView = string.Format("-{0}", j - 1);
                        return stapre + stabandView;
                    }
                }
                else
                {
                    if (sta > 0)
                    {
                        // dbstrForm is inserted literally into "+{0}", so it must itself be a
                        // composite format with a {0} placeholder, which then receives the
                        // remainder.
                        stabandView = string.Format(string.Format("+{0}", dbstrForm), sta - (j - 1) * majorval);
                        return stabandView;
                    }
                    if (sta == 0)
                    {
                        return stapre + "0";
                    }
                    else
                    {
                        stabandView = string.Format(string.Format("-{0}", dbstrForm), Math.Abs(Math.Abs(sta) - (j - 1) * majorval));
                        return stabandView;
                    }
                }
            }
            else if (staview == 1)//规则里程
            {
                // Mode 1 formats the whole station with dbstrForm; any other staview value yields
                // an empty string.
                stabandView = string.Format(dbstrForm, sta);
                return stabandView;
            }
            return stabandView;
        }

        /// <summary>
        /// Estimates the elevation at sta from straight PVI tangents, ignoring vertical-curve
        /// shape: the first PVI beyond sta is projected back along its incoming grade, and a
        /// station past them all is extended from the last one.
        /// </summary>
        private double getPVIEle(IAeccProfilePVIs pPVICollection, double sta)
        {
            int tmpPVIcnt = 0;
            double retele = 0;
            tmpPVIcnt = pPVICollection.Count;
            int pvicnt = 0;
            double prevpviel = 0;
            double prevgradeout = 0;
            double prevpvista = 0;
            for (int i = 0; i < tmpPVIcnt; i++)
            {
                IAeccProfilePVICurve tmpCurve;
                AeccProfilePVICurveType tmpcvtype;
                IAeccProfilePVI tmpPVI = pPVICollection.Item(i);
                // Only PVIs that are curves of the three handled kinds take part; other PVIs are
                // skipped and are not counted in pvicnt.
                if (tmpPVI is IAeccProfilePVICurve)
                {
                    double tmpSt = 0;
                    double tmpEd = 0;
                    double tmpStart = 0;
                    double tmpEnd = 0;
                    double tmpgin = 0;
                    double tmpgout = 0;
                    tmpCurve = (IAeccProfilePVICurve)tmpPVI;
                    if (tmpCurve != null)
                    {
                        tmpcvtype = tmpCurve.EntityType;
                        if (tmpcvtype == AeccProfilePVICurveType.aeccParabola)
                        {
                            IAeccProfilePVICurveParabolic pCrv = (IAeccProfilePVICurveParabolic)tmpCurve;
                            tmpStart = pCrv.BeginStation;
                            tmpEnd = pCrv.EndStation;
                            tmpSt = pCrv.BeginElevation;
                            tmpEd = pCrv.EndElevation;
                            tmpgin = pCrv.GradeIn;
                            tmpgout = pCrv.GradeOut;
                        }
                        else if (tmpcvtype == AeccProfilePVICurveType.aeccProfileArc)
                        {
                            IAeccProfilePVICurveCircular pCrv = (IAeccProfilePVICurveCircular)tmpCurve;
                            tmpStart = pCrv.BeginStation;
                            tmpEnd = pCrv.EndStation;
                            tmpSt = pCrv.BeginElevation;
                            tmpEd = pCrv.EndElevation;
                            tmpgin = pCrv.GradeIn;
                            tmpgout = pCrv.GradeOut;
                        }
                        else if (tmpcvtype == AeccProfilePVICurveType.aeccAsymmetric)
                        {
                            IAeccProfilePVICurveAsymmetric pCrv = (IAeccProfilePVICurveAsymmetric)tmpCurve;
                            tmpStart = pCrv.BeginStation;
                            tmpEnd = pCrv.EndStation;
                            tmpSt = pCrv.BeginElevation;
                            tmpEd = pCrv.EndElevation;
                            tmpgin = pCrv.GradeIn;
                            tmpgout = pCrv.GradeOut;
                        }
                        else
                        {
                            continue;
                        }
                    }
                    else
                    {
                        tmpgin = tmpPVI.GradeIn;
                        tmpgout = tmpPVI.GradeOut;
                    }
                    double pCurveSta = tmpPVI.Station;
                    double pCurveEle = tmpPVI.Elevation;
                    pvicnt++;
                    if (sta < pCurveSta)
                    {
                        // E.g. a PVI at station 100, elevation 50, grade in 0.02: sta 80 gives 50
                        // − 0.02 × 20 = 49.6; grades act as rise per unit of station.
                        return pCurveEle - tmpgin * (pCurveSta - sta);
                    }
                    else if (sta > pCurveSta)
                    {
                        // Passed PVIs are remembered so a station beyond the last one can be
                        // extended along that PVI's outgoing grade.
                        prevgradeout = tmpgout;
                        prevpviel = pCurveEle;
                        prevpvista = pCurveSta;
                        continue;
                    }
                    else
                    {
                        return pCurveEle;
                    }
                }
            }
            // With no usable PVI the elevation returned is 0.
            if (pvicnt == 0)
            {
                return retele;
            }
            // E.g. last PVI at 300, elevation 52, grade out −0.01: sta 350 gives 52 − 0.5 = 51.5.
            return prevpviel + prevgradeout * (sta - prevpvista);
        }

        /// <summary>
        /// Splits a station into a major label and a minor label returned through the ref strings,
        /// counting majorval units the same way as sokudenbandview.
        /// </summary>
        private void sokudenwakeview(double sta, ref string stamajor, ref string staminor)
        {
            string retstr;
            int j = 0;
            for (j = 0; j * majorval <= Math.Abs(sta) + 0.00001; j++)
            {

                double tmps = Math.Abs(Math.Abs(sta) - j * majorval);
            }

            if (staview == 0)
            {
                // E.g. majorval 1000, sta 3250: stamajor = stapre + "3", staminor = "+" and 250
                // formatted by dbstrForm; an exact 3000 gives "+" with 0 instead of dropping the
                // minor part.
                if (sta > 0)
                {
                    retstr = string.Format("{0}{1}", stapre, j - 1);
                    stamajor = retstr;
                    retstr = string.Format("+{0}", dbstrForm);
                    retstr = string.Format(retstr, sta - (j - 1) * majorval);
                    staminor = retstr;
                }
                else if (sta == 0)
                {
                    stamajor = stapre + "0";
                    retstr = string.Format("+{0}", dbstrForm);
                    staminor = string.Format(retstr, 0);
                }
                else
                {
                    // Negative stations carry the sign after stapre, e.g. −1250 gives stapre +
                    // "-1" and "-" with 250.
                    retstr = string.Format("{0}-{1}", stapre, j - 1);
                    stamajor = retstr;
                    retstr = string.Format("-{0}", dbstrForm);
                    retstr = string.Format(retstr, Math.Abs(Math.Abs(sta) - (j - 1) * majorval));
                    staminor = retstr;
                }
            }
            else
            {
                // Any staview other than 0 leaves the major label empty and puts the whole
                // formatted station in the minor label.
                stamajor = "";
                retstr = string.Format(dbstrForm, sta);
                staminor = retstr;
            }
        }

        /// <summary>
        /// Converts an angle value to text through CADCommon.AcdbAngToS, passing the arguments 1
        /// and −1 unchanged.
        /// </summary>
        private string getAngStr(double val)
        {
            string retstr;
            retstr = string.Empty;
            // The buffer is pre-filled with spaces and its Capacity is passed as the buffer size;
            // the text written into it is then trimmed of padding spaces and trailing null
            // characters.
            System.Text.StringBuilder tmpp1 = new System.Text.StringBuilder("                      ");
            CADCommon.AcdbAngToS(val, 1, -1, tmpp1, (UIntPtr)tmpp1.Capacity);
            retstr = string.Format("{0}", tmpp1).Trim(new char[] { ' ' }).Trim(new char[] { '\0' });
            return retstr;
        }

        /// <summary>
        /// 获取当前纵断面dview
        /// </summary>
        /// <param name="proFileView">纵断面</param>
        /// <param name="AlignP">道路信息</param>
        /// <param name="siteP">SITE信息</param>
        /// <returns></returns>
        private bool GetInterface(IAeccDocument aeccDoc, ProfileView proFileView, ref Autodesk.AECC.Interop.Land.IAeccProfileView pProfileView, ref IAeccAlignment pAlignment)
        {
            // Returns false without any lookup when the COM document has neither siteless
            // alignments nor sites.
            if (aeccDoc.AlignmentsSiteless.Count == 0 && aeccDoc.Sites.Count == 0)
            {
                return false;
            }
            Database acCurDb = HostApplicationServices.WorkingDatabase;
            // The transaction opens the .NET Alignment read-only just to read its handle; it is
            // disposed without Commit, so it ends without changes.
            using (Transaction tr = acCurDb.TransactionManager.StartTransaction())
            {
                Alignment tmpAlign = null;
                tmpAlign = tr.GetObject(proFileView.AlignmentId, OpenMode.ForRead) as Alignment;
                if (tmpAlign != null)
                {
                    foreach (IAeccAlignment pAxis in aeccDoc.AlignmentsSiteless)
                    {
                        // COM handles are upper-cased and compared with the text of the .NET
                        // handle; after that the match is exact string equality.
                        if (pAxis.Handle.ToUpper().CompareTo(tmpAlign.Handle.ToString()) == 0)
                        {
                            pAlignment = pAxis;
                            break;
                        }
                    }

                    // Site alignments are searched after the siteless ones; the break leaves only
                    // the inner loop, so the outer loop keeps scanning the remaining sites and a
                    // later match would replace pAlignment.
                    for (int i = 0; i <= aeccDoc.Sites.Count - 1; i++)
                    {
                        IAeccSite pSite = aeccDoc.Sites.Item(i);
                        for (int j = 0; j <= pSite.Alignments.Count - 1; j++)
                        {
                            IAeccAlignment pAxis = pSite.Alignments.Item(j);
                            if (pAxis.Handle.ToUpper().CompareTo(tmpAlign.Handle.ToString()) == 0)
                            {
                                pAlignment = pAxis;
                                break;
                            }
                        }
                    }
                    // The profile view is found among the matched alignment's profile views by the
                    // same handle comparison.
                    if (pAlignment != null)
                    {
                        foreach (IAeccProfileView pProfileV in pAlignment.ProfileViews)
                        {
                            if (pProfileV.Handle.ToUpper().CompareTo(proFileView.Handle.ToString()) == 0)
                            {
                                pProfileView = pProfileV;
                                break;
                            }
                        }
                    }
                }
            }

            // Success needs both outputs set; they are ref parameters assigned only on a match, so
            // a caller passes them in as null to keep an old value from passing for a result.
            if (pProfileView == null || pAlignment == null)
            {
                return false;
            }
            else
            {
                return true;
            }
        }

        /// <summary>
        /// Static, so all state comes through the shared MyPlugin.acrxEntryPoint instance: for
        /// EXPLODE with bExplodeCommandCheck set, or for EXPORTC3DDRAWING, it refreshes dimscale
        /// and calls drawtriangle with the stored position, scale, flag, colour and layer.
        /// </summary>
        public static void ExplodeCommandCheck()
        {

            // Command names are compared case-insensitively through ToUpper; the EXPLODE path also
            // needs the bExplodeCommandCheck flag, while EXPORTC3DDRAWING does not.
            if (MyPlugin.acrxEntryPoint.commandName.ToUpper().CompareTo("EXPLODE") == 0 && MyPlugin.acrxEntryPoint.bExplodeCommandCheck)
            {
                Database acCurDb = HostApplicationServices.WorkingDatabase;
                // dimscale is reread from the working database's Dimscale before drawtriangle
                // runs.
                MyPlugin.acrxEntryPoint.dimscale = acCurDb.Dimscale;

                Point3d posval = MyPlugin.acrxEntryPoint.pRightpos;

                double vectscale = MyPlugin.acrxEntryPoint.dVectscale;
                int iflag = MyPlugin.acrxEntryPoint.iFlag;
                int iaxiscolor = MyPlugin.acrxEntryPoint.iAxiscolor;
                string straxislayer = MyPlugin.acrxEntryPoint.strAxislayer;
                MyPlugin.acrxEntryPoint.drawtriangle(posval, vectscale, iflag, 2.0, iaxiscolor, straxislayer);
            }
            if (MyPlugin.acrxEntryPoint.commandName.ToUpper().CompareTo("EXPORTC3DDRAWING") == 0)
            {
                Database acCurDb = HostApplicationServices.WorkingDatabase;
                MyPlugin.acrxEntryPoint.dimscale = acCurDb.Dimscale;

                Point3d posval = MyPlugin.acrxEntryPoint.pRightpos;

                double vectscale = MyPlugin.acrxEntryPoint.dVectscale;
                int iflag = MyPlugin.acrxEntryPoint.iFlag;
                int iaxiscolor = MyPlugin.acrxEntryPoint.iAxiscolor;
                string straxislayer = MyPlugin.acrxEntryPoint.strAxislayer;
                MyPlugin.acrxEntryPoint.drawtriangle(posval, vectscale, iflag, 2.0, iaxiscolor, straxislayer);
            }

        }

        /// <summary>
        /// btUnknown is the zero value, so a default BANNERDRAWINFO carries it.
        /// </summary>
        enum BANNERTYPE
        {
            btUnknown,
            btJH,
            btMLIT,
            btHRDB
        };
        /// <summary>
        /// Pairs a banner kind with a view name and a second set of names held in the ViewName2009
        /// array.
        /// </summary>
        struct BANNERDRAWINFO
        {
            public BANNERTYPE BannerType;
            public string ViewName;
            public string[] ViewName2009;
        };
        /// <summary>
        /// Callback that draws one band: it receives the orientation, the COM profile view, the
        /// band index and origin, the title text, the Is2009 flag, the WorldDraw to draw into and
        /// the AcrxEntryPoint instance.
        /// </summary>
        delegate void CUSTOMDRAWFUNC(AeccDisplayOrientation viewMode, IAeccProfileView profileView, int nBandIndex, Point3d varOriginBand, string titletxt, bool Is2009, WorldDraw wd, AcrxEntryPoint acrxEntryPoint);

        /// <summary>
        /// Associates a band name, plus the BandName2009 array, with the callback that draws it,
        /// its band style type and its title text.
        /// </summary>
        struct BANDDRAWINFO
        {
            public string BandName;
            public string[] BandName2009;
            public CUSTOMDRAWFUNC CustomDrawFunc;
            public AeccBandStyleType bandstype;
            public string TitleText;
        };

        /// <summary>
        /// Bit values for what to draw: frame 1, title frame 2, title text 4; obiShapeOnly 3 is
        /// frame plus title frame, obiTitleOnly 6 is title frame plus title text, and obiAll 7 is
        /// all three. The enum has no [Flags] attribute, so the combined members are plain values.
        /// </summary>
        private enum ObiItem
        {
            obiFrame = 1,
            obiTitleFrame = 2,
            obiTitleText = 4,
            obiShapeOnly = 3,
            obiTitleOnly = 6,
            obiAll = 7
        };
    }

}
