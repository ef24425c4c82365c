/*
 * Draws a vertical-geometry band under an AECC profile view during AutoCAD's draw pass, labelling
 * the finished-ground profile that getBandCommonStyle returns for the band. drawjudansenkei
 * converts the view's start and end stations through the alignment's station equations and finds
 * the band origin. It then walks the profile's PVIs, keeping only curve PVIs. For each one inside
 * the view it draws a CGPObjEx elevation marker at its station, plus a slope segment back to the
 * previous curve PVI that carries the grade and length; a start marker, a closing segment and an
 * end marker are added at the view edges. The spacing between items comes from the extents of a
 * sample length label, and a marker switches to a DrawType 1 form with a Length when the space is
 * tight. Text height and format read for the band are written back into the bandtxtheight and
 * dbstrForm fields of the AcrxEntryPoint instance passed in.
 */
using System;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Customization;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AECC.Interop.Land;
using Autodesk.AECC.Interop.Base;
using AeccCustomDraw.Logic;
using static AeccCustomDraw.Common.CADCommon;
using static AeccCustomDraw.Logic.CiviView;
using Autodesk.AutoCAD.Runtime;

namespace AeccCustomDraw
{
    public partial class AcrxEntryPoint : DrawableOverrule
    {
        #region 绘制纪念式断链线型

        /// <summary>
        /// Static, but reads and writes state through the acrxEntryPoint argument; viewMode is not
        /// read here. titletxt goes on to getBandCommonStyle by ref. The local bandx first taken
        /// from the instance field is replaced from the band style height before any use.
        /// </summary>
        private static void drawjudansenkei(AeccDisplayOrientation viewMode, IAeccProfileView profileView, int nBandIndex,
            Point3d varOriginBand, string titletxt, bool Is2009, WorldDraw wd, AcrxEntryPoint acrxEntryPoint)
        {
            IAeccProfileView pv = profileView;
            IAeccAlignment align = pv.Parent;
            IAeccStationEquations sATEquations = align.StationEquations;
            double curStart, curEnd;
            double bandx = acrxEntryPoint.bandx;

            curStart = pv.StationStart;
            curEnd = pv.StationEnd;
            acrxEntryPoint.getBackSta(curEnd, ref sATEquations, false);
            acrxEntryPoint.getBackSta1(curStart, ref sATEquations, false);
            // curStart and curEnd become the view limits after getBackSta1 and getBackSta map them
            // through sATEquations; every station compared or drawn below is in this converted
            // form.
            curStart = acrxEntryPoint.getBackSta1(curStart, ref sATEquations);
            curEnd = acrxEntryPoint.getBackSta(curEnd, ref sATEquations);
            // curStartInc keeps the converted view start and never changes, so station minus
            // curStartInc plus varOrigin.X gives a drawing X. Example: with curStartInc 1000,
            // varOrigin.X 500 and a PVI at 1250, the marker sits at X 750, even after curStart is
            // raised below.
            double curStartInc = curStart;
            Point3d varOrigin = varOriginBand;

            AeccProfileViewBandSetItem band = pv.BandSet.Item(nBandIndex);
            double radiusH = 0.0;
            radiusH = band.BandStyle.Height;
            // bandx is the band height after processunits. Markers use four fifths of it as Radius
            // and sit at half of it above varOrigin.Y, which is the band's mid line.
            bandx = acrxEntryPoint.processunits(radiusH);
            IAeccDisplayStyle grBandStyle = null;
            IAeccDisplayStyle abrBandStyle = null;
            IAeccDisplayStyle tBandStyle = null;
            IAeccBandTitleStyle titleBandStyle = null;
            IAeccProfile dmProfile = null, gpProfile = null;
            // Fills the band's display styles, title and two profiles by ref. Further down, only
            // tBandStyle's layer and dmProfile are used.
            acrxEntryPoint.getBandCommonStyle(profileView, nBandIndex, ref grBandStyle, ref abrBandStyle, ref tBandStyle, ref titleBandStyle, ref titletxt, ref dmProfile, ref gpProfile);

            string currlayername = tBandStyle.Layer;

            // With Is2009 the origin X is the profile view position of the converted view start at
            // elevation 0, and the band's Y is kept; otherwise DrawObiFrame fills varOrigin by
            // ref.
            if (Is2009)
            {
                double _x, _y;
                object _z;
                profileView.FindXYAtStationAndElevation(curStartInc, 0, out _x, out _y, out _z);
                varOrigin = new Point3d(_x,
                     varOrigin.Y, varOrigin.Z);
            }
            else
            {
                acrxEntryPoint.DrawObiFrame(profileView, nBandIndex, ref varOrigin, wd, 7);
            }

            //提取动态数据

            IAeccProfiles varProfiles = align.Profiles;
            // The band is drawn only when the alignment owns at least one existing-ground profile,
            // even though the values drawn come from dmProfile; the loop stops at the first match.
            int iGrFlag = 0;
            int varProfilesCount = varProfiles.Count;
            for (int i = 0; i < varProfilesCount; ++i)
            {
                if (varProfiles.Item(i).Type == AeccProfileType.aeccExistingGround)
                {
                    iGrFlag = 1;
                    break;
                }
            }
            //没有计算有效的地面线参考数据进行返回
            if (iGrFlag == 0)
            {
                return;
            }

            //绘制文本:i=*L=*PVI桩号 高程

            //设置文本颜色
            int ColorIndex = 256;
            double textheight = acrxEntryPoint.bandtxtheight;
            string textstyle = acrxEntryPoint.dbstrForm;
            // getBandStyle starts from the current instance values and may replace the colour
            // index, text height and format. Writing them back to the fields makes the CGPObjEx
            // items below use the band's values. ColorIndex starts at 256, the ByLayer colour
            // index.
            acrxEntryPoint.getBandStyle(profileView, "verticalgeometry", acrxEntryPoint.bandName, ref ColorIndex, ref textheight, ref textstyle);
            acrxEntryPoint.bandtxtheight = textheight;
            acrxEntryPoint.dbstrForm = textstyle;
            Extents2d ext = new Extents2d();
            // The sample length text sizes every slope label. Its extents at the band text height
            // give heightVal. Its width, plus lableLen of 1 on each side, gives wVal, the space a
            // label needs between two markers.
            string strext = "L=1000.000";
            double lableLen = 1;
            double heightVal = 0;

            //取得能显示的文本的高度与长度
            ext = FromAcDbTextStyleAndExtents(strext, acrxEntryPoint.bandtxtheight);
            heightVal = ext.MaxPoint.Y - ext.MinPoint.Y;
            double wVal = 0;
            wVal = lableLen * 2 + (ext.MaxPoint.X - ext.MinPoint.X);

            double bandStart = curStart;
            double bandEnd = curEnd;
            IAeccProfile pProfile;
            // Only a finished-ground dmProfile is labelled; a missing one, or one of any other
            // type, ends the draw here.
            if (dmProfile != null)
            {
                if (dmProfile.Type == AeccProfileType.aeccFinishedGround)
                {
                    pProfile = dmProfile;
                }
                else
                {
                    return;
                }
            }

            else
            {
                return;
            }

            IAeccProfilePVIs pPVIs = pProfile.PVIs;
            int pviCount = pPVIs.Count;
            //单组地面线的极值
            bandStart = pProfile.StartingStation;
            bandEnd = pProfile.EndingStation;

            //两条地面线的范围
            double start = curStart;
            // Loop state. start is the station of the previous curve PVI, or the view start before
            // the first one. iStart is where the space after the last marker ends, so the next
            // segment can begin there. rpm and iEnd hold the grade and station the closing segment
            // is measured from. markStart counts the curve PVIs seen, starting at -1.
            double ximin, zi = 0, rpm = 0, iStart = 0, iEnd = 0;
            int markStart = -1;

            // tpm, tmk and tpk record the first curve PVI beyond the view end: its station, the
            // grade running into it, and a flag that it was found.
            double tpm = 0, tmk = 0;
            int tpk = 0;

            // endSta, parabolastart and firstSlopeTo record curve PVIs before the view start: the
            // last one's station, how many there are, and the grade leaving the last one. Both
            // groups are read only when no marker falls inside the view.
            double endSta = 0;
            int parabolastart = 0;
            double lastSlopeTo = 0.0;
            double firstSlopeTo = 0.0;

            // markerCount counts the elevation markers drawn at curve PVIs within the view. If it
            // stays at zero, the single-segment case at the end is drawn instead.
            int markerCount = 0;

            // Only curve PVIs are labelled and plain PVIs are skipped. Each segment therefore runs
            // from one curve PVI to the next and carries the grade leaving the earlier one.
            for (int i = 0; i < pviCount; i++)
            {
                IAeccProfilePVI tempItem = pPVIs.Item(i);
                if (tempItem == null)
                {
                    continue;
                }
                if (!(tempItem is IAeccProfilePVICurve))
                {
                    continue;
                }
                IAeccProfilePVICurve classtemp = (IAeccProfilePVICurve)tempItem;
                double _s, _e, _be, _ee, gradein, gradeout;
                if (classtemp == null)
                {
                    gradein = tempItem.GradeIn;
                    gradeout = tempItem.GradeOut;
                }
                else
                {
                    AeccProfilePVICurveType entType = classtemp.EntityType;
                    // Parabolic, circular and asymmetric curves each give their grades through
                    // their own interface; any other curve type is skipped as if absent. Only
                    // gradein and gradeout are used afterwards.
                    if (entType == AeccProfilePVICurveType.aeccParabola)
                    {
                        IAeccProfilePVICurveParabolic temp = (IAeccProfilePVICurveParabolic)classtemp;
                        _s = temp.BeginStation;
                        _e = temp.EndStation;
                        _be = temp.BeginElevation;
                        _ee = temp.EndElevation;
                        gradein = temp.GradeIn;
                        gradeout = temp.GradeOut;
                    }
                    else if (entType == AeccProfilePVICurveType.aeccProfileArc)
                    {
                        IAeccProfilePVICurveCircular temp = (IAeccProfilePVICurveCircular)classtemp;
                        _s = temp.BeginStation;
                        _e = temp.EndStation;
                        _be = temp.BeginElevation;
                        _ee = temp.EndElevation;
                        gradein = temp.GradeIn;
                        gradeout = temp.GradeOut;
                    }
                    else if (entType == AeccProfilePVICurveType.aeccAsymmetric)
                    {
                        IAeccProfilePVICurveAsymmetric temp = (IAeccProfilePVICurveAsymmetric)classtemp;
                        _s = temp.BeginStation;
                        _e = temp.EndStation;
                        _be = temp.BeginElevation;
                        _ee = temp.EndElevation;
                        gradein = temp.GradeIn;
                        gradeout = temp.GradeOut;
                    }
                    else
                    {
                        continue;
                    }
                }

                // Pulls the view limits inside the profile's station range so markers stay within
                // its ends. This runs for every curve PVI, but only the first pass can change the
                // values.
                if (curStart < bandStart)
                {
                    curStart = bandStart;
                }
                if (curEnd > bandEnd)
                {
                    curEnd = bandEnd;
                }
                // On the first curve PVI, start is set to the clamped view start, so its segment
                // is measured from the view edge; markStart then becomes 0 for that PVI and rises
                // afterwards.
                if (markStart == -1)
                {
                    start = curStart;
                }
                markStart++;
                ximin = tempItem.Station;
                zi = tempItem.Elevation;
                // Records the first curve PVI beyond the view end, once. The grade into it is its
                // own gradein if it is the first curve PVI; otherwise it is the grade leaving the
                // previous curve PVI, which is the grade across the view end.
                if (ximin > curEnd && tpk == 0)
                {
                    tpm = ximin;
                    tpk++;
                    if (markStart == 0)
                    {
                        tmk = gradein;
                    }
                    else
                    {
                        tmk = lastSlopeTo;
                    }
                }

                // Each curve PVI before the view overwrites these, so after the loop they describe
                // the one nearest the view start.
                if (ximin < curStart)
                {
                    endSta = ximin;
                    parabolastart++;
                    firstSlopeTo = gradeout;
                }
                // The start marker at the view start is drawn on the first curve PVI whatever that
                // PVI's station is, and it shows the profile elevation at the view start.
                if (markStart == 0)
                {
                    //当前文本框最后绘制的位置
                    CGPObjEx chj = new CGPObjEx();
                    chj.LayerName = currlayername;
                    chj.IneColor = (ushort)ColorIndex;
                    chj.DrawType = (long)0;
                    chj.ShowString[2] = string.Empty;
                    chj.Radius = bandx * 4 / 5;

                    // This X equals varOrigin.X unless curStart was raised to the profile start.
                    chj.Position = new Point3d(
                        curStart - curStartInc + varOrigin.X,
                        bandx / 2 + varOrigin.Y, 0
                        );
                    chj.TextHeight = acrxEntryPoint.bandtxtheight;
                    double lineLen = chj.Radius / 2;
                    double lineSta = 0,
                            _curStart = curStart,
                           _startSta = 0, _endSta = 0;
                    // The lookup station is clamped to dmProfile's converted range, so getPVIEle
                    // is only asked for a station the profile covers.
                    _startSta = dmProfile.StartingStation;
                    _endSta = dmProfile.EndingStation;
                    _startSta = acrxEntryPoint.getBackSta1(_startSta, ref sATEquations);
                    _endSta = acrxEntryPoint.getBackSta(_endSta, ref sATEquations);
                    if (_curStart < _startSta)
                    {
                        _curStart = _startSta;
                    }
                    else if (_curStart > _endSta)
                    {
                        _curStart = _endSta;
                    }
                    lineSta = acrxEntryPoint.getPVIEle(pPVIs, _curStart);
                    chj.ShowString[2] = string.Format(acrxEntryPoint.dbstrForm, lineSta);
                    //线长大于半径值
                    if (ximin > curStart && ximin - curStart - chj.Radius - wVal < 0)
                    {
                        // When the first curve PVI is ahead but closer than Radius plus wVal, the
                        // start marker takes DrawType 1 with a Length. Example: gap 20, Radius 8,
                        // wVal 15 and heightVal 2 give 20-8-15<0, and 15+4<=20, so Length is
                        // (20-15)/2 = 2.5. With a gap of 18 the Length falls back to heightVal.
                        if (wVal + heightVal * 2 <= ximin - curStart)
                        {
                            chj.DrawType = (long)1;
                            chj.Length = (ximin - curStart - wVal) / 2;
                        }
                        else
                        {
                            chj.DrawType = (long)1;
                            chj.Length = heightVal;
                        }
                        // lineLen is the space the start marker takes after the view start: half
                        // the Radius for DrawType 0, or its Length for DrawType 1.
                        lineLen = chj.Length;
                    }
                    chj.Create(wd);
                    // A first curve PVI lying exactly on the view start is counted here, because
                    // the marker block below needs ximin above curStart.
                    if (ximin >= curStart && ximin <= curEnd)
                    {
                        markerCount++;
                    }

                    // The next segment starts after the start marker's space. The first curve
                    // PVI's outgoing grade and the view start are kept for the closing segment, in
                    // case no later marker replaces them.
                    iStart = curStart + lineLen; rpm = gradeout; iEnd = curStart;
                }

                // Curve PVIs after the view start, up to and including its end, get an elevation
                // marker gEx at their station and a slope segment leading to them.
                if (ximin > curStart && ximin <= curEnd)
                {
                    CGPObjEx gEx = new CGPObjEx();
                    gEx.LayerName = currlayername;
                    gEx.IneColor = (ushort)ColorIndex;
                    gEx.DrawType = (long)0;
                    gEx.ShowString[2] = string.Empty;
                    gEx.Radius = bandx * 4 / 5;
                    gEx.Position = new Point3d(
                        ximin - curStartInc + varOrigin.X,
                        bandx / 2 + varOrigin.Y, 0);
                    gEx.TextHeight = acrxEntryPoint.bandtxtheight;
                    // For the first curve PVI, the segment cgEx runs from the view start and uses
                    // the PVI's incoming grade, since no earlier curve PVI is labelled.
                    if (markStart == 0)
                    {
                        CGPObjEx cgEx = new CGPObjEx();
                        cgEx.LayerName = currlayername;
                        cgEx.IneColor = (ushort)ColorIndex;
                        cgEx.DrawType = (long)2;
                        cgEx.ShowString[0] = string.Empty;
                        cgEx.ShowString[1] = string.Empty;
                        cgEx.Radius = bandx * 4 / 5;
                        cgEx.Position = new Point3d(
                        0,
                        bandx / 2 + varOrigin.Y, 0);
                        cgEx.TextHeight = acrxEntryPoint.bandtxtheight;
                        // Segment ends are Position and Position1 on the band's mid line, each
                        // converted to a drawing X with curStartInc and varOrigin.X.
                        if (curStartInc <= curStart)
                        {
                            //线长大于半径值
                            if (ximin - curStart - gEx.Radius - wVal < 0)
                            {
                                // Tight case: gEx follows the same Length rule as the start
                                // marker, and the segment fills the gap minus twice gEx.Length.
                                // Example: gap 20 and Length 2.5 give a segment of 15, from
                                // curStart+2.5 to curStart+17.5.
                                gEx.DrawType = (long)1;
                                if (wVal + heightVal * 2 <= ximin - curStart)
                                {
                                    gEx.Length = (ximin - curStart - wVal) / 2;
                                }
                                else
                                {
                                    gEx.Length = heightVal;
                                }
                                cgEx.Length = ximin - curStart - gEx.Length * 2;

                                cgEx.Position = new Point3d(
                                    curStart - curStartInc + gEx.Length + varOrigin.X,
                                    cgEx.Position.Y, cgEx.Position.Z);
                                cgEx.Position1 = new Point3d(
                                curStart - curStartInc + cgEx.Length + gEx.Length + varOrigin.X,
                                cgEx.Position1.Y, cgEx.Position1.Z);
                            }
                            else
                            {
                                // Wide case: the segment leaves half a Radius at each end.
                                // Example: gap 50 and Radius 8 give a segment of 42, from
                                // curStart+4 to curStart+46.
                                cgEx.Length = ximin - curStart - gEx.Radius;
                                cgEx.Position = new Point3d(

                                    curStart - curStartInc + gEx.Radius / 2 + varOrigin.X,
                                    cgEx.Position.Y, cgEx.Position.Z);
                                cgEx.Position1 = new Point3d(
                                    curStart - curStartInc + gEx.Radius / 2 + cgEx.Length + varOrigin.X,
                                    cgEx.Position1.Y, cgEx.Position1.Z);
                            }

                        }
                        else
                        {
                            // When the view start lies before curStart, the segment begins at
                            // curStart and ends half a Radius before the PVI. As the space runs
                            // out, it falls back to a leader form and then to a zero-length item.
                            if (ximin - gEx.Radius / 2 > curStart)
                            {
                                cgEx.Length = ximin - gEx.Radius / 2 - curStart;
                                cgEx.Position = new Point3d(
                                    curStart - curStartInc + varOrigin.X,
                                    cgEx.Position.Y, cgEx.Position.Z);
                                cgEx.Position1 = new Point3d(
                             curStart - curStartInc + cgEx.Length + varOrigin.X,
                             cgEx.Position1.Y, cgEx.Position1.Z);
                            }
                            else if (ximin - heightVal > curStart && ximin - gEx.Radius / 2 <= curStart)
                            {
                                //线长大于0小于文本长度，但需要绘制指引线
                                gEx.DrawType = (long)1;
                                // The leader Length is the gap minus the label width, or heightVal
                                // when the gap cannot hold both.
                                if (wVal + heightVal <= ximin - curStart)
                                {
                                    gEx.Length = ximin - curStart - wVal;
                                }
                                else
                                {
                                    gEx.Length = heightVal;
                                }
                                cgEx.Length = ximin - gEx.Length - curStart;
                                cgEx.Position = new Point3d(
                               curStart - curStartInc + varOrigin.X,
                               cgEx.Position.Y, cgEx.Position.Z);
                                cgEx.Position1 = new Point3d(
                             curStart - curStartInc + cgEx.Length + varOrigin.X,
                             cgEx.Position1.Y, cgEx.Position1.Z);

                            }
                            else
                            {
                                //线长等于0，立绘制指引线
                                cgEx.Length = 0;
                                // With no room, the segment gets zero length at the midpoint
                                // between the PVI and the view start.
                                cgEx.Position = new Point3d(
                                (ximin + curStart) / 2 - curStartInc + varOrigin.X,
                                cgEx.Position.Y, cgEx.Position.Z);
                                cgEx.Position1 = new Point3d(
                              cgEx.Position.X,
                             cgEx.Position1.Y, cgEx.Position1.Z);
                            }
                        }

                        // The grade text shows the absolute value, so the sign travels in
                        // IsLiftUp, which is true only for a rising grade; a grade of exactly zero
                        // counts as not rising.
                        if (gradein > 0)
                        {
                            cgEx.IsLiftUp = true;
                        }
                        else
                        {
                            cgEx.IsLiftUp = false;
                        }
                        // P3 formats the grade as a percentage with three decimals; for example,
                        // 0.0125 gives 1.250 % in the current culture. L is the station distance
                        // from the view start to the PVI, not the drawn length.
                        cgEx.ShowString[0] = string.Format("i={0:P3}", Math.Abs(gradein));
                        cgEx.ShowString[1] = string.Format("L={0:F3}m", ximin - curStart);
                        // A first curve PVI at, or within 0.00001 of, the view start leaves no
                        // segment to draw.
                        if (ximin - curStart > 0.00001)
                        {
                            cgEx.Create(wd);
                        }
                    }
                    else
                    {
                        // For later curve PVIs, the segment chj runs from the previous curve PVI
                        // at station start and is labelled with the grade leaving it.
                        CGPObjEx chj = new CGPObjEx();
                        chj.LayerName = currlayername;
                        chj.IneColor = (ushort)ColorIndex;
                        chj.DrawType = (long)2;
                        chj.ShowString[0] = string.Empty;
                        chj.ShowString[1] = string.Empty;
                        chj.Radius = bandx * 4 / 5;
                        chj.Position = new Point3d(
                        0,
                        bandx / 2 + varOrigin.Y, 0);
                        chj.Position1 = new Point3d(
                        0,
                        bandx / 2 + varOrigin.Y, 0);
                        chj.TextHeight = acrxEntryPoint.bandtxtheight;
                        // When the previous curve PVI is inside the view, the segment is fitted
                        // between its station and the new marker. Otherwise the segment starts at
                        // iStart, which is still the end of the start marker's space.
                        if (start >= curStart && start < curEnd)
                        {
                            //线长大于半径值
                            if (ximin - start - gEx.Radius - wVal < 0)
                            {
                                // Matches the tight case of the first segment: the segment fills
                                // the gap between the two curve PVIs minus twice gEx.Length, and
                                // ends gEx.Length before the new PVI.
                                gEx.DrawType = (long)1;
                                if (wVal + heightVal * 2 <= ximin - start)
                                {
                                    gEx.Length = (ximin - start - wVal) / 2;
                                }
                                else
                                {
                                    gEx.Length = heightVal;
                                }
                                chj.Length = ximin - start - gEx.Length * 2;

                                chj.Position = new Point3d(
                                    ximin - curStartInc - gEx.Length - chj.Length + varOrigin.X,
                                    chj.Position.Y, chj.Position.Z);
                                chj.Position1 = new Point3d(
                                  ximin - curStartInc - gEx.Length + varOrigin.X,
                                  chj.Position1.Y, chj.Position1.Z);
                            }
                            else if (iStart < start + gEx.Radius / 2)
                            {
                                // If the previous marker's space reaches beyond half a Radius
                                // after it, the segment starts where that space ends, at iStart,
                                // rather than half a Radius after start.
                                chj.Length = ximin - iStart - gEx.Radius / 2;
                                chj.Position = new Point3d(
                                    iStart - curStartInc + varOrigin.X,
                                    chj.Position.Y, chj.Position.Z);
                                chj.Position1 = new Point3d(
                                    chj.Position.X + chj.Length,
                                    chj.Position1.Y, chj.Position1.Z);
                            }
                            else
                            {
                                // Otherwise half a Radius is left at each end, as for the first
                                // segment.
                                chj.Length = ximin - start - gEx.Radius;

                                chj.Position = new Point3d(
                                    ximin - curStartInc - gEx.Radius / 2 - chj.Length + varOrigin.X,
                                    chj.Position.Y, chj.Position.Z);
                                chj.Position1 = new Point3d(
                                  ximin - curStartInc - gEx.Radius / 2 + varOrigin.X,
                                  chj.Position1.Y, chj.Position1.Z);
                            }

                        }
                        else
                        {
                            // Same three-way fit as the first segment, but measured from iStart
                            // instead of curStart.
                            if (ximin - gEx.Radius / 2 > iStart)
                            {
                                chj.Length = ximin - gEx.Radius / 2 - iStart;
                                chj.Position = new Point3d(
                                    iStart - curStartInc + varOrigin.X,
                                    chj.Position.Y, chj.Position.Z);
                                chj.Position1 = new Point3d(
                             iStart - curStartInc + chj.Length + varOrigin.X,
                             chj.Position1.Y, chj.Position1.Z);
                            }
                            else if (ximin - heightVal > iStart && ximin - gEx.Radius / 2 <= iStart)
                            {
                                //线长大于0小于文本长度，但需要绘制指引线
                                gEx.DrawType = (long)1;
                                // The leader Length is the space after iStart minus the label
                                // width, or heightVal when that space cannot hold both.
                                if (wVal + heightVal <= ximin - iStart)
                                {
                                    gEx.Length = ximin - iStart - wVal;
                                }
                                else
                                {
                                    gEx.Length = heightVal;
                                }

                                chj.Length = ximin - gEx.Length - iStart;
                                chj.Position = new Point3d(
                               iStart - curStartInc + varOrigin.X,
                               chj.Position.Y, chj.Position.Z);
                                chj.Position1 = new Point3d(
                                     iStart - curStartInc + chj.Length + varOrigin.X,
                             chj.Position1.Y, chj.Position1.Z);

                            }
                            else
                            {
                                //线长等于0，立绘制指引线
                                chj.Length = 0;
                                // The zero-length item is centred between the PVI and the view
                                // start, not iStart.
                                chj.Position = new Point3d(
                                (ximin + curStart) / 2 - curStartInc + varOrigin.X,
                                chj.Position.Y, chj.Position.Z);
                                chj.Position1 = new Point3d(
                              chj.Position.X,

                             chj.Position1.Y, chj.Position1.Z);
                            }
                        }
                        // lastSlopeTo is the gradeout of the previous curve PVI, set at the end of
                        // the last pass.
                        if (lastSlopeTo > 0)
                        {
                            chj.IsLiftUp = true;
                        }
                        else
                        {
                            chj.IsLiftUp = false;
                        }
                        chj.ShowString[0] = string.Format("i={0:P3}", Math.Abs(lastSlopeTo));
                        // L is the station distance between the two curve PVIs, even when the
                        // earlier one lies before the view start and the drawn segment is cut at
                        // the view edge.
                        chj.ShowString[1] = string.Format("L={0:F3}m", ximin - start);
                        chj.Create(wd);
                    }


                    double _ele = 0;

                    // The marker shows the profile elevation at the PVI station, clamped to the
                    // converted profile range as for the start marker.
                    double sta1 = ximin;

                    double _startSta = 0, _endSta = 0;
                    _startSta = dmProfile.StartingStation;
                    _endSta = dmProfile.EndingStation;
                    _startSta = acrxEntryPoint.getBackSta1(_startSta, ref sATEquations);
                    _endSta = acrxEntryPoint.getBackSta(_endSta, ref sATEquations);
                    if (sta1 < _startSta)
                    {
                        sta1 = _startSta;
                    }
                    else if (sta1 > _endSta)
                    {
                        sta1 = _endSta;
                    }
                    _ele = acrxEntryPoint.getPVIEle(pPVIs, sta1);

                    gEx.ShowString[2] = string.Format(acrxEntryPoint.dbstrForm, _ele);
                    gEx.Create(wd);

                    markerCount++;
                    double llabelLen = 0;
                    // llabelLen is the space the marker takes after its station, and the next
                    // segment starts at ximin plus that. Example: Radius 8 with DrawType 0 gives
                    // iStart = ximin + 4.
                    if (gEx.DrawType == 0)
                    {
                        llabelLen = gEx.Radius / 2;
                    }
                    else if (gEx.DrawType == 1)
                    {
                        llabelLen = gEx.Length;
                    }
                    // rpm and iEnd now describe this PVI, so the closing segment uses its outgoing
                    // grade and measures L from its station.
                    iStart = ximin + llabelLen; rpm = gradeout; iEnd = ximin;

                }

                // start and lastSlopeTo are updated for every curve PVI, including those outside
                // the view, so each new segment measures from the nearest earlier curve PVI.
                start = ximin;
                lastSlopeTo = gradeout;

            }

            // A closing segment and end marker are drawn only if a marker was drawn at a curve PVI
            // within the view and its space ends before the view end.
            if (markerCount > 0 && iStart < curEnd)
            {
                // The end marker sits at the view end and shows the profile elevation there.
                CGPObjEx gEx = new CGPObjEx();
                gEx.LayerName = currlayername;
                gEx.IneColor = (ushort)ColorIndex;
                gEx.DrawType = (long)0;
                gEx.ShowString[2] = string.Empty;
                gEx.Radius = bandx * 4 / 5;
                gEx.Position = new Point3d(
                    curEnd - curStartInc + varOrigin.X,
                    bandx / 2 + varOrigin.Y, 0);
                gEx.TextHeight = acrxEntryPoint.bandtxtheight;

                double zi1 = 0;

                double sta1 = curEnd;

                double _startSta = 0, _endSta = 0;
                _startSta = dmProfile.StartingStation;
                _endSta = dmProfile.EndingStation;
                _startSta = acrxEntryPoint.getBackSta1(_startSta, ref sATEquations);
                _endSta = acrxEntryPoint.getBackSta(_endSta, ref sATEquations);
                if (sta1 < _startSta)
                {
                    sta1 = _startSta;
                }
                else if (sta1 > _endSta)
                {
                    sta1 = _endSta;
                }
                zi1 = acrxEntryPoint.getPVIEle(pPVIs, sta1);

                gEx.ShowString[2] = string.Format(acrxEntryPoint.dbstrForm, zi1);
                // The end marker's tight test uses half a Radius, not a full one. Example:
                // curEnd-iStart 16, Radius 8, wVal 15 and heightVal 2 give 16-4-15<0; since 17>16,
                // Length becomes heightVal.
                if (curEnd - iStart - gEx.Radius / 2 - wVal < 0)
                {
                    if (wVal + heightVal <= curEnd - iStart)
                    {
                        gEx.DrawType = (long)1;
                        gEx.Length = curEnd - iStart - wVal;
                    }
                    else
                    {
                        gEx.DrawType = (long)1;
                        gEx.Length = heightVal;
                    }
                }

                gEx.Create(wd);
                CGPObjEx cgEx = new CGPObjEx();
                cgEx.LayerName = currlayername;
                cgEx.IneColor = (ushort)ColorIndex;
                cgEx.DrawType = (long)2;
                cgEx.ShowString[0] = string.Empty;
                cgEx.ShowString[1] = string.Empty;
                cgEx.Radius = bandx * 4 / 5;
                cgEx.Position = new Point3d(
                    iStart - curStartInc + varOrigin.X,
                    bandx / 2 + varOrigin.Y, 0);
                cgEx.TextHeight = acrxEntryPoint.bandtxtheight;
                // The closing segment runs from iStart up to the end marker's space: half a Radius
                // before curEnd for DrawType 0, or its Length before curEnd for DrawType 1.
                if (gEx.DrawType == 0)
                {
                    cgEx.Length = curEnd - iStart - gEx.Radius / 2;
                }
                else
                {
                    cgEx.Length = curEnd - iStart - gEx.Length;
                }

                cgEx.Position1 = new Point3d(
                    cgEx.Position.X + cgEx.Length,
                    cgEx.Position1.Y, cgEx.Position1.Z);
                if (rpm > 0)
                {
                    cgEx.IsLiftUp = true;
                }
                else
                {
                    cgEx.IsLiftUp = false;
                }
                cgEx.ShowString[0] = string.Format("i={0:P3}", Math.Abs(rpm));
                // L is measured from iEnd, the last marker's station (the view start if only the
                // start marker was drawn), to the view end.
                cgEx.ShowString[1] = string.Format("L={0:F3}m", curEnd - iEnd);
                cgEx.Create(wd);
            }

            // With no marker inside the view, only the start marker has been drawn. When a curve
            // PVI lies before or after the view, one end marker and one segment across the whole
            // view are added.
            if (markerCount == 0)
            {
                if (parabolastart > 0 || tpk > 0)//骑在断链线里的，需要画字符串
                {
                    double wVall = 0;
                    CGPObjEx gEx = new CGPObjEx();
                    gEx.LayerName = currlayername;
                    gEx.IneColor = (ushort)ColorIndex;
                    gEx.DrawType = (long)0;
                    gEx.ShowString[2] = string.Empty;
                    gEx.Radius = bandx * 4 / 5;
                    gEx.Position = new Point3d(
                        curEnd - curStartInc + varOrigin.X,
                        bandx / 2 + varOrigin.Y, 0);
                    gEx.TextHeight = acrxEntryPoint.bandtxtheight;
                    // wVall is the end marker's space, either half a Radius or its Length, and it
                    // is taken off the segment length below.
                    wVall = gEx.Radius / 2;
                    double zi1 = 0;

                    double sta1 = curEnd;

                    double _startSta = 0, _endSta = 0;
                    _startSta = dmProfile.StartingStation;
                    _endSta = dmProfile.EndingStation;
                    _startSta = acrxEntryPoint.getBackSta1(_startSta, ref sATEquations);
                    _endSta = acrxEntryPoint.getBackSta(_endSta, ref sATEquations);
                    if (sta1 < _startSta)
                    {
                        sta1 = _startSta;
                    }
                    else if (sta1 > _endSta)
                    {
                        sta1 = _endSta;
                    }
                    zi1 = acrxEntryPoint.getPVIEle(pPVIs, sta1);

                    gEx.ShowString[2] = string.Format(acrxEntryPoint.dbstrForm, zi1);
                    if (curEnd - curStart - gEx.Radius / 2 - wVal < 0)
                    {
                        if (wVal + heightVal <= curEnd - curStart)
                        {
                            gEx.DrawType = (long)1;
                            gEx.Length = curEnd - curStart - wVal;
                        }
                        else
                        {
                            gEx.DrawType = (long)1;
                            gEx.Length = heightVal;
                        }
                        wVall = gEx.Length;
                    }

                    gEx.Create(wd);
                    CGPObjEx cgEx = new CGPObjEx();
                    cgEx.LayerName = currlayername;
                    cgEx.IneColor = (ushort)ColorIndex;
                    cgEx.DrawType = (long)2;
                    cgEx.ShowString[0] = string.Empty;
                    cgEx.ShowString[1] = string.Empty;
                    cgEx.Radius = bandx * 4 / 5;
                    // The segment label depends on which sides have curve PVIs. With both, it
                    // shows the grade leaving the last curve PVI before the view and the distance
                    // between the two curve PVIs around the view; for example, endSta 900 and tpm
                    // 1400 give L=500.000m.
                    if (parabolastart > 0 && tpk > 0)
                    {
                        if (firstSlopeTo > 0)
                        {
                            cgEx.IsLiftUp = true;
                        }
                        else
                        {
                            cgEx.IsLiftUp = false;
                        }
                        cgEx.ShowString[0] = string.Format("i={0:P3}", Math.Abs(firstSlopeTo));
                        cgEx.ShowString[1] = string.Format("L={0:F3}m", tpm - endSta);
                    }
                    else if (tpk > 0)
                    {
                        // With curve PVIs only after the view, it shows the grade into the first
                        // of them, and L runs from the view start to that PVI.
                        if (tmk > 0)
                        {
                            cgEx.IsLiftUp = true;
                        }
                        else
                        {
                            cgEx.IsLiftUp = false;
                        }
                        cgEx.ShowString[0] = string.Format("i={0:P3}", Math.Abs(tmk));
                        cgEx.ShowString[1] = string.Format("L={0:F3}m", tpm - curStart);
                    }
                    else
                    {
                        // With curve PVIs only before the view, it shows the grade leaving the
                        // last of them, and L runs from that PVI to the view end.
                        if (firstSlopeTo > 0)
                        {
                            cgEx.IsLiftUp = true;
                        }
                        else
                        {
                            cgEx.IsLiftUp = false;
                        }
                        cgEx.ShowString[0] = string.Format("i={0:P3}", Math.Abs(firstSlopeTo));
                        cgEx.ShowString[1] = string.Format("L={0:F3}m", curEnd - endSta);
                    }

                    cgEx.Position = new Point3d(
                    curStart - curStartInc + varOrigin.X,
                    bandx / 2 + varOrigin.Y, 0);

                    cgEx.TextHeight = acrxEntryPoint.bandtxtheight;

                    // The segment starts right at the view start, leaving no space for the start
                    // marker, and stops wVall before the view end.
                    cgEx.Length = curEnd - curStart - wVall;
                    cgEx.Position1 = new Point3d(
                        cgEx.Position.X + cgEx.Length,
                        cgEx.Position1.Y, cgEx.Position1.Z);
                    cgEx.Create(wd);
                }
            }
        }
        #endregion
    }
}
