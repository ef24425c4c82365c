/*
 * Decides whether a Civil 3D profile view gets custom drawing in place of its normal display, and
 * if so draws that drawing: left-axis ticks, elevation labels, a rectangle beside the axis, a
 * vertical-scale marker and a banner. It chooses the drawing from the banner type returned by
 * GetBannerType for the view style's name. It first loads shared fields that later steps read:
 * dimscale, bandtxtheight, pProfileView, staview, stapre, majorval and minorval. It also writes
 * axis colour, layer, marker position and vertical scale to MyPlugin.acrxEntryPoint before calling
 * drawtriangle or drawscaleobj. processunits and processscale both scale by the dimscale field, so
 * they only give correct sizes after it has been set at the top of JPAeccProfileViewDraw.
 */
using System;
using System.ComponentModel.Design;
using System.Linq;

using AeccCustomDraw.Common;
using AeccCustomDraw.Logic;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AECC.Interop.UiLand;
using Autodesk.AECC.Interop.Land;
using CAD = Autodesk.AutoCAD.Interop;
using CADCOM = Autodesk.AutoCAD.Interop.Common;
using CivilDB = Autodesk.Civil.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using System.Security.Policy;

namespace AeccCustomDraw
{
    public partial class AcrxEntryPoint : DrawableOverrule
    {
        /// <summary>
        /// JH/MLIT/HRDB 배너 스타일의 단면도 뷰에 대해 Drawable을 오버룰하는 함수.
        /// 선 그리기 함수나 텍스트 생성 함수 등을 호출하여 축 눈금, 레이블, 배너를 그림.
        /// </summary>
        /// <param name="proFileView">C3D 단면 뷰</param>
        /// <param name="varOriginBand">배너 그리기 기준 원점</param>
        /// <param name="drawable">Drawable</param>
        /// <param name="wd">WorldDraw</param>
        /// <returns>true면 Drawable 고유 렌더링, false면 원본 렌더링 사용</returns>
        public bool JPAeccProfileViewDraw(CivilDB.ProfileView proFileView, Point3d varOriginBand, Drawable drawable, WorldDraw wd)
        {
            // Every early return below hands back this value while it is still false. It only
            // becomes true once a known banner type has been found.
            bool bret = false;
            // The banner routines receive this local copy by ref. Point3d is a struct passed here
            // by value, so any change they make stays inside this call.
            Point3d warOriginBand = varOriginBand;

            // 치수 스타일 스케일값 읽기
            Database ws = HostApplicationServices.WorkingDatabase;
            // This is stored first because processunits and processscale multiply by the field.
            // Every text height, tick length and marker offset computed later depends on it.
            dimscale = ws.Dimscale;

            // COM <-> .NET Interop 객체 초기화
            var aeccdoc = (IAeccDocument)aeccApp.ActiveDocument;
            IAeccDatabase aeccDb = null;
            // The AutoCAD COM database is used only as a gate further down: when it is null,
            // nothing is drawn and false is returned.
            CADCOM.IAcadDatabase pAcDb = acadApp.ActiveDocument.Database;

            // 1) aeccDb 가져오기
            aeccDb = (IAeccDatabase)aeccApp.ActiveDocument.Database;

            // The try covers only the alignment and profile-view lookup. Any exception there
            // returns false, which leaves the view with its normal display.
            try
            {
                // 2) Sites / Alignment / ProfileView
                AeccAlignmentsSiteless aeccAlignsSiteless = aeccdoc.AlignmentsSiteless;
                AeccAlignment pAeccAlign = new AeccAlignment();
                AeccSites aeccSites = aeccdoc.Sites;
                AeccSite pSite = new AeccSite();

                // Siteless 선형이 없으면 첫 번째 Site의 첫 번째 선형 사용
                if (aeccAlignsSiteless.Count == 0)
                {
                    // When the drawing has no siteless alignments, the first alignment of the
                    // first site stands in for it.
                    pAeccAlign = aeccDb.Sites.Item(0).Alignments.Item(0);
                }

                // Siteless도 0이고 Sites도 0이면 종료
                if (aeccAlignsSiteless.Count <= 0 && aeccSites.Count <= 0)
                {
                    return bret; // false
                }

                // A siteless alignment takes priority: when at least one exists, its first item is
                // used. Otherwise the site alignment picked above is used.
                AeccAlignment pAeccAlignment = new AeccAlignment();
                if (aeccAlignsSiteless.Count == 0)
                {
                    pAeccAlignment = pAeccAlign;
                }
                else
                {
                    pAeccAlignment = aeccAlignsSiteless.Item(0);
                }

                AeccProfileViews aeccProfileViews = pAeccAlignment.ProfileViews;

                // When the chosen alignment has no profile views and the drawing has sites, the
                // first site's first alignment is tried instead. The pProfileView field is set
                // from whichever alignment has one.
                if (aeccProfileViews.Count <= 0 && aeccSites.Count > 0)
                {
                    var tmpPsite = aeccSites.Item(0);
                    var tmpPAlign = tmpPsite.Alignments.Item(0);
                    var tmpProfileViews = tmpPAlign.ProfileViews;

                    if (tmpProfileViews.Count <= 0)
                    {
                        return bret; // ProfileView 없으면 종료
                    }
                    // The pProfileView field is only assigned when some alignment has a profile
                    // view. Otherwise it keeps whatever it held before.
                    pProfileView = tmpProfileViews.Item(0);
                }
                else if (aeccProfileViews.Count > 0)
                {
                    pProfileView = aeccProfileViews.Item(0);
                }
            }
            catch (Exception e)
            {
                // 에러 발생 시 그냥 종료
                return bret;
            }

            // Everything that draws sits inside this check, so a null AutoCAD database gives a
            // false result.
            if (pAcDb != null)
            {
                // 배너 텍스트 높이 계산
                if (aeccDb != null)
                {
                    var settings = aeccDb.Settings;
                    if (settings != null)
                    {
                        var drawingSettings = settings.DrawingSettings;
                        if (drawingSettings != null)
                        {
                            var unitZoneSettings = drawingSettings.UnitZoneSettings;
                            if (unitZoneSettings != null)
                            {
                                // Worked example: a DrawingScale of 500 gives 500 * 2.5 / 1000 =
                                // 1.25 for the banner text height. If any settings object along
                                // the chain is null, bandtxtheight keeps its previous value.
                                double scaleVal = 1000;
                                scaleVal = unitZoneSettings.DrawingScale;
                                bandtxtheight = (scaleVal * 2.5) / 1000.0;
                            }
                        }
                    }
                }

                // C3D 핵심 객체
                IAeccAlignment aeccAlignment = null;
                IAeccProfileView aeccProfileView = null;

                // GetInterface()로 alignment, profileView 얻기
                if (!GetInterface(aeccdoc, proFileView, ref aeccProfileView, ref aeccAlignment))
                {
                    return bret; // false
                }

                // aeccAlignment != null 이면 본격적으로 눈금/띠/배너 그림
                if (aeccAlignment != null)
                {
                    // 라벨셋 → 눈금/레이블 정보
                    var labelSet = aeccAlignment.LabelSet;
                    var majors = labelSet.MajorStationLabelSet;
                    var minors = labelSet.MinorStationLabelSet;

                    // These counts bound the loops that read the station label sets of the
                    // alignment.
                    int pLabelCount = majors.Count;
                    int pMinorLabelCount = minors.Count;

                    // Reset on every draw so that a prefix or flag found for one view does not
                    // carry over to the next.
                    staview = 0;
                    stapre = string.Empty;

                    int i;
                    // (1) 주 측점 라벨셋
                    for (i = 0; i < pLabelCount; i++)
                    {
                        var majorItem = majors.Item(i);
                        // Only the first label set of the major-station type is read, and the loop
                        // stops there in every case. Its increment goes to majorval. The text
                        // before the first "<" in its first text component becomes stapre, so
                        // "AB<x>" gives "AB". staview is set to 1 only when "|FD" appears in that
                        // text.
                        if (majorItem.Type == AeccLabelSetType.aeccAlignmentMajorStationsLabelSet)
                        {
                            majorval = majorItem.Increment;
                            var compArr = majorItem.Style.TextComponents;
                            if (compArr.Count <= 0)
                                break;

                            var cont = compArr[0].Contents;
                            string val = cont.Value;
                            int idx = val.IndexOf("<");
                            if (idx != -1)
                            {
                                stapre = val.Substring(0, idx);
                            }

                            if (val.IndexOf("|FD") == -1)
                            {
                                break;
                            }

                            staview = 1;
                            break;
                        }
                    }

                    // (2) 보조 측점 라벨셋
                    if (pMinorLabelCount <= 0)
                    {
                        // When there are no minor label sets, the minor increment falls back to
                        // the major one.
                        minorval = majorval;
                    }
                    for (i = 0; i < pMinorLabelCount; i++)
                    {
                        var minorItem = minors.Item(i);
                        // The first minor-station set supplies minorval, and the loop stops at it.
                        if (minorItem.Type == AeccLabelSetType.aeccAlignmentMinorStationsLabelSet)
                        {
                            minorval = minorItem.Increment;
                            var compArr = minorItem.Style.TextComponents;
                            if (compArr.Count <= 0)
                                break;
                            var cont = compArr[0];
                            break;
                        }
                    }

                    // (3) 프로파일 뷰 작성 로직
                    var pPvstyle = aeccProfileView.get_Style();
                    // The left axis of the view style supplies the tick intervals, tick lengths,
                    // label format, colour and layer used for every item drawn below.
                    var axisleft = pPvstyle.LeftAxis;

                    double val_elevmax = aeccProfileView.ElevationMax;
                    double val_elevmin = aeccProfileView.ElevationMin;
                    double val_vertscale = aeccProfileView.VerticalScale;  // 수직축 배율
                    // This range is in elevation units. It sets the tick counts and, once
                    // multiplied by the vertical scale, the height of the rectangle.
                    double height_rng = val_elevmax - val_elevmin;

                    var minortick = axisleft.MinorTickStyle;
                    var majortick = axisleft.MajorTickStyle;
                    var disleft = axisleft.DisplaySyle2d;

                    // 축 레이어/색상
                    string strlayer = string.Empty;
                    int iaxiscolor = 256;
                    string strdata = string.Empty;
                    strdata = disleft.Layer;
                    iaxiscolor = disleft.Color;
                    strlayer = strdata;

                    // 기본값
                    double dLabelsize = 2.5;
                    // Three decimals is the default label precision, used unless the label format
                    // carries a "|P" code.
                    int locval = 3;
                    string strLabelfmt = string.Empty;

                    dLabelsize = majortick.Height;
                    strLabelfmt = majortick.Text;

                    // majorsize holds the minor tick interval and axissize the major tick
                    // interval, while talsize and labelsize hold the minor and major tick lengths.
                    double majorsize = minortick.Interval;
                    double talsize = minortick.Size;
                    double axissize = majortick.Interval;
                    double labelsize = majortick.Size;

                    string strcdata = strLabelfmt;

                    int formatInt = -1;
                    // The single character after "|P" is the decimal count. For example,
                    // "...|P2..." gives locval 2.
                    formatInt = strcdata.IndexOf("|P");
                    if (formatInt != -1)
                    {
                        locval = int.Parse(strcdata.Substring(formatInt + 2, 1));
                    }

                    // The major interval is kept before scaling because labels show elevations,
                    // not drawing distances.
                    double val_lab = axissize;
                    double val_scal = majorsize;

                    // 치수 스타일 스케일 반영
                    talsize = processunits(talsize);
                    labelsize = processunits(labelsize);

                    // Counts are taken in elevation units before the vertical scale is applied.
                    // For example, a range of 20 with intervals of 2 and 5 gives multipleval 10
                    // and laborcount 4.
                    int multipleval = (int)(height_rng / majorsize);
                    int laborcount = (int)(height_rng / axissize);

                    // 수직축 배율 반영
                    majorsize *= val_vertscale;
                    axissize *= val_vertscale;

                    string BannerName = pPvstyle.Name;
                    bool bBold = false;
                    // The style name and the bold flag are passed by ref, so GetBannerType can
                    // change both. bBold decides below whether ticks, labels and the rectangle are
                    // drawn or skipped.
                    BANNERTYPE nBannertype = GetBannerType(ref BannerName, ref bBold);

                    // Any recognised banner type makes the result true, even when bold mode skips
                    // most of the axis drawing.
                    bret = (nBannertype != BANNERTYPE.btUnknown);
                    if (nBannertype == BANNERTYPE.btJH || nBannertype == BANNERTYPE.btMLIT)
                    {
                        // 보조 눈금 영역 (짧은 선)
                        if (!bBold)
                        {
                            // The minor tick at k = 0 sits on the origin. Because the loop stops
                            // at k < multipleval, no minor tick is drawn at the top of the range.
                            // With 10 ticks at 2 × scale 10, they fall at Y offsets 0, 20, … 180.
                            for (int k = 0; k < multipleval; k++)
                            {
                                // Every tick starts offsetval to the left of the band origin and
                                // runs further left by its tick length.
                                Point3d jrstpt = new Point3d(
                                    (-1) * offsetval + warOriginBand.X,
                                    (k * majorsize) + warOriginBand.Y,
                                    0
                                );
                                Point3d jrendpt = new Point3d(
                                    (-1) * (offsetval + talsize) + warOriginBand.X,
                                    (k * majorsize) + warOriginBand.Y,
                                    0
                                );
                                Line pTmpLine = new Line(jrstpt, jrendpt);
                                pTmpLine.ColorIndex = iaxiscolor;
                                pTmpLine.Layer = strlayer;
                                // Each temporary Line is drawn into the WorldDraw and disposed
                                // right away. It is never added to the database.
                                wd.Geometry.Draw(pTmpLine);
                                pTmpLine.Dispose();
                            }
                        }

                        // 큰 축/장축
                        for (int k = 0; k <= laborcount; k++)
                        {
                            // The loop includes k = laborcount, so the top major tick is drawn.
                            // With laborcount 4, that makes five ticks at offsets 0 to 4 *
                            // axissize.
                            Point3d resPt = new Point3d(
                                (-1) * offsetval + warOriginBand.X,
                                (k * axissize) + warOriginBand.Y,
                                0
                            );
                            Point3d respt = new Point3d(
                                (-1) * (offsetval + labelsize) + warOriginBand.X,
                                (k * axissize) + warOriginBand.Y,
                                0
                            );
                            if (!bBold)
                            {
                                Line pLine1 = new Line(resPt, respt);
                                pLine1.ColorIndex = iaxiscolor;
                                pLine1.Layer = strlayer;
                                wd.Geometry.Draw(pLine1);
                                pLine1.Dispose();
                            }

                            // 레이블 텍스트 (소수점 format)
                            double val = val_elevmin + (k * val_lab);
                            string coordvalue;
                            // The format string gets locval zeros. With locval 2 it becomes
                            // "{0:0.00}", so elevmin 100, interval 5 and k = 2 give "110.00".
                            string strFormat = "{0:0.";
                            for (int j = 0; j < locval; j++)
                                strFormat += "0";
                            strFormat += "}";
                            coordvalue = string.Format(strFormat, val);

                            // Only the bottom label gets the "DL=" prefix, for example
                            // "DL=100.00".
                            if (k == 0)
                            {
                                string tt = coordvalue;
                                coordvalue = string.Format("DL={0}", tt);
                            }

                            // 실제 텍스트 위치
                            double datumlocx, datumlocy;
                            datumlocx = resPt.X;
                            datumlocy = resPt.Y;

                            // The text is moved left by a tenth of the text height plus half the
                            // minor tick length, and up by a tenth of the text height.
                            datumlocx -= (processunits(dLabelsize) * 0.1);
                            datumlocx -= (talsize / 2);
                            datumlocy += (processunits(dLabelsize) * 0.1);

                            Point3d cmtxt = new Point3d(datumlocx, datumlocy, resPt.Z);

                            // CMText로 그림
                            if (!bBold)
                            {
                                // Labels are drawn only in non-bold mode. In bold mode the label
                                // string is still built, because its width positions the scale
                                // marker.
                                CMText cmText = new CMText()
                                {
                                    Color = ((ushort)iaxiscolor),
                                    LayerName = strlayer,
                                    Align = 9,
                                    TextString = coordvalue,
                                    TextHeight = processunits(dLabelsize),
                                    Location = cmtxt
                                };
                                cmText.Create(wd);
                            }

                            if (k == 0)
                            {
                                // 첫 행(또는 0번)인 경우 배너/스케일 작업
                                Extents2d ext = CADCommon.FromAcDbTextStyleAndExtents(coordvalue, processunits(dLabelsize));
                                Point3d denpt = cmtxt;

                                // The marker's X is the label position minus the measured width of
                                // the bottom label, shifted right by offsetval in bold mode. Its Y
                                // is the label Y plus processscale(5). For example, with dimscale
                                // 100 it sits 500 units above the label.
                                double widthtext = (ext.MaxPoint.X - ext.MinPoint.X);
                                double thekspt = cmtxt.X;
                                thekspt = thekspt - widthtext;
                                if (bBold)
                                {
                                    // 굵은 배너의 경우 dOffval 만큼 보정
                                    thekspt = thekspt + offsetval;
                                }

                                denpt = new Point3d(thekspt, cmtxt.Y + processscale(5), cmtxt.Z);
                                // These values are stored on MyPlugin.acrxEntryPoint before the
                                // marker is drawn. iFlag 0 marks this branch, and the HRDB branch
                                // writes 1.
                                MyPlugin.acrxEntryPoint.pRightpos = denpt;

                                // The command name is compared after ToUpper, so letter case does
                                // not matter. Only EXPORTC3DDRAWING draws the triangle, and every
                                // other command draws the scale object.
                                MyPlugin.acrxEntryPoint.dVectscale = val_vertscale;
                                MyPlugin.acrxEntryPoint.iFlag = 0;
                                MyPlugin.acrxEntryPoint.iAxiscolor = iaxiscolor;
                                MyPlugin.acrxEntryPoint.strAxislayer = strlayer;

                                // 명령 이름이 EXPORTC3DDRAWING 이면 삼각형, 아니면 drawscaleobj
                                if (MyPlugin.acrxEntryPoint.commandName.ToUpper().CompareTo("EXPORTC3DDRAWING") == 0)
                                {
                                    // 삼각형
                                    drawtriangle(denpt, val_vertscale, 0, 2, iaxiscolor, strlayer);
                                }
                                else
                                {
                                    // 스케일 객체
                                    drawscaleobj(denpt, 15, val_vertscale, 0, 2, iaxiscolor, strlayer, drawable, wd);
                                }
                            }
                        }

                        // 배너 왼쪽 세로선(±)
                        if (!bBold)
                        {
                            // The four points form a closed rectangle half a minor tick wide, to
                            // the left of offsetval. It runs from the origin up to height_rng *
                            // vertical scale, for example 20 * 10 = 200 units.
                            Point3d p1 = new Point3d((-1) * offsetval + warOriginBand.X, 0 + warOriginBand.Y, 0);
                            Point3d p2 = new Point3d((-1) * (offsetval + talsize / 2) + warOriginBand.X, 0 + warOriginBand.Y, 0);
                            Point3d p3 = new Point3d((-1) * (offsetval + talsize / 2) + warOriginBand.X, height_rng * val_vertscale + warOriginBand.Y, 0);
                            Point3d p4 = new Point3d((-1) * (offsetval + 0) + warOriginBand.X, height_rng * val_vertscale + warOriginBand.Y, 0);

                            Line l1 = new Line(p1, p2);
                            Line l2 = new Line(p2, p3);
                            Line l3 = new Line(p3, p4);
                            Line l4 = new Line(p4, p1);

                            l1.ColorIndex = iaxiscolor; l1.Layer = strlayer;
                            l2.ColorIndex = iaxiscolor; l2.Layer = strlayer;
                            l3.ColorIndex = iaxiscolor; l3.Layer = strlayer;
                            l4.ColorIndex = iaxiscolor; l4.Layer = strlayer;

                            wd.Geometry.Draw(l1);
                            wd.Geometry.Draw(l2);
                            wd.Geometry.Draw(l3);
                            wd.Geometry.Draw(l4);
                            l1.Dispose();
                            l2.Dispose();
                            l3.Dispose();
                            l4.Dispose();
                        }

                        // 배너 상/하단 텍스트 (drawbanner1 / drawbanner2)
                        if (nBannertype == BANNERTYPE.btJH)
                        {
                            // The JH type uses drawbanner1, and the only other type that reaches
                            // this branch, MLIT, uses drawbanner2.
                            drawbanner1(aeccProfileView, val_vertscale, ref warOriginBand, bBold, wd);
                        }
                        else
                        {
                            drawbanner2(aeccProfileView, val_vertscale, ref warOriginBand, bBold, wd);
                        }
                    }
                    else if (nBannertype == BANNERTYPE.btHRDB)
                    {
                        // HRDB 배너
                        double dAfterscale = processscale(5);
                        double dBeforescale = processscale(15);

                        // 보조 눈금 영역 (짧은 선)
                        if (!bBold)
                        {
                            // The HRDB branch repeats the same minor-tick, major-tick and label
                            // layout as the JH/MLIT branch above. It differs only in the first
                            // label text and in where the marker goes.
                            for (int k = 0; k < multipleval; k++)
                            {
                                Point3d jrstpt = new Point3d(
                                    (-1) * offsetval + warOriginBand.X,
                                    (k * majorsize) + warOriginBand.Y,
                                    0
                                );
                                Point3d jrendpt = new Point3d(
                                    (-1) * (offsetval + talsize) + warOriginBand.X,
                                    (k * majorsize) + warOriginBand.Y,
                                    0
                                );
                                Line pTmpLine = new Line(jrstpt, jrendpt);
                                pTmpLine.ColorIndex = iaxiscolor;
                                pTmpLine.Layer = strlayer;
                                wd.Geometry.Draw(pTmpLine);
                                pTmpLine.Dispose();
                            }
                        }

                        // 큰 축
                        for (int k = 0; k <= laborcount; k++)
                        {
                            // resPt is the inner end of the major tick at offsetval, and respt is
                            // the outer end, labelsize further left.
                            Point3d resPt = new Point3d(
                                (-1) * offsetval + warOriginBand.X,
                                (k * axissize) + warOriginBand.Y,
                                0
                            );
                            Point3d respt = new Point3d(
                                (-1) * (offsetval + labelsize) + warOriginBand.X,
                                (k * axissize) + warOriginBand.Y,
                                0
                            );
                            if (!bBold)
                            {
                                Line pLine1 = new Line(resPt, respt);
                                pLine1.ColorIndex = iaxiscolor;
                                pLine1.Layer = strlayer;
                                wd.Geometry.Draw(pLine1);
                                pLine1.Dispose();
                            }

                            // 레이블
                            double val = val_elevmin + (k * val_lab);
                            string strFormat = "{0:0.";
                            for (int j = 0; j < locval; j++)
                                strFormat += "0";
                            strFormat += "}";
                            string coordvalue = string.Format(strFormat, val);

                            // In bold mode the bottom HRDB label is the bare number. Otherwise it
                            // gets the "DL=" prefix.
                            if (k == 0)
                            {
                                string tt = coordvalue;
                                if (bBold)
                                    coordvalue = string.Format("{0}", tt);
                                else
                                    coordvalue = string.Format("DL={0}", tt);
                            }

                            // 실제 텍스트
                            resPt = new Point3d(resPt.X - processunits(dLabelsize) * 0.1 - talsize / 2, resPt.Y + processunits(dLabelsize) * 0.1, resPt.Z);

                            // resPt was just moved to the text location, so the marker calculation
                            // below starts from the label point, not the tick point.
                            if (!bBold)
                            {
                                CMText cmText = new CMText()
                                {
                                    Color = ((ushort)iaxiscolor),
                                    LayerName = strlayer,
                                    Align = 9,
                                    TextString = coordvalue,
                                    TextHeight = processunits(dLabelsize),
                                    Location = resPt
                                };
                                cmText.Create(wd);
                            }

                            if (k == 0)
                            {
                                Extents2d ext = CADCommon.FromAcDbTextStyleAndExtents(coordvalue, processunits(dLabelsize));
                                Point3d denpt;

                                // In bold mode the marker uses the same rule as the JH/MLIT
                                // branch: label X minus label width plus offsetval, and label Y
                                // plus processscale(5).
                                if (bBold)
                                {
                                    double widthtext = (ext.MaxPoint.X - ext.MinPoint.X);
                                    double thekspt = resPt.X;
                                    thekspt -= widthtext;
                                    if (bBold) thekspt += offsetval;
                                    denpt = new Point3d(thekspt, (resPt.Y + dAfterscale), resPt.Z);
                                }
                                else
                                {
                                    // In non-bold mode the marker sits processscale(5) left of the
                                    // outer end of the bottom major tick, and four times that
                                    // distance below the band origin. For example, with dimscale 1
                                    // it is at X - 5 and Y - 20.
                                    double thekspt = respt.X - dAfterscale;
                                    if (bBold) thekspt += offsetval;
                                    denpt = new Point3d(thekspt, (-1) * dAfterscale * 4 + warOriginBand.Y, respt.Z);
                                }

                                MyPlugin.acrxEntryPoint.pRightpos = denpt;
                                MyPlugin.acrxEntryPoint.dVectscale = val_vertscale;
                                // iFlag 1 and the marker mode argument 1 mark the HRDB layout for
                                // the marker routines.
                                MyPlugin.acrxEntryPoint.iFlag = 1;
                                MyPlugin.acrxEntryPoint.iAxiscolor = iaxiscolor;
                                MyPlugin.acrxEntryPoint.strAxislayer = strlayer;

                                if (MyPlugin.acrxEntryPoint.commandName.ToUpper().CompareTo("EXPORTC3DDRAWING") == 0)
                                {
                                    // 삼각형
                                    drawtriangle(denpt, val_vertscale, 1, 2, iaxiscolor, strlayer);
                                }
                                else
                                {
                                    // 스케일 객체
                                    drawscaleobj(denpt, 15, val_vertscale, 1, 2, iaxiscolor, strlayer, drawable, wd);
                                }
                            }
                        }

                        // 배너 좌측 세로선(±)
                        if (!bBold)
                        {
                            // This is the same rectangle beside the axis as in the JH/MLIT branch.
                            Point3d p1 = new Point3d((-1) * offsetval + warOriginBand.X, 0 + warOriginBand.Y, 0);
                            Point3d p2 = new Point3d((-1) * (offsetval + talsize / 2) + warOriginBand.X, 0 + warOriginBand.Y, 0);
                            Point3d p3 = new Point3d((-1) * (offsetval + talsize / 2) + warOriginBand.X, height_rng * val_vertscale + warOriginBand.Y, 0);
                            Point3d p4 = new Point3d((-1) * (offsetval + 0) + warOriginBand.X, height_rng * val_vertscale + warOriginBand.Y, 0);

                            Line l1 = new Line(p1, p2);
                            Line l2 = new Line(p2, p3);
                            Line l3 = new Line(p3, p4);
                            Line l4 = new Line(p4, p1);

                            l1.ColorIndex = iaxiscolor; l1.Layer = strlayer;
                            l2.ColorIndex = iaxiscolor; l2.Layer = strlayer;
                            l3.ColorIndex = iaxiscolor; l3.Layer = strlayer;
                            l4.ColorIndex = iaxiscolor; l4.Layer = strlayer;

                            wd.Geometry.Draw(l1);
                            wd.Geometry.Draw(l2);
                            wd.Geometry.Draw(l3);
                            wd.Geometry.Draw(l4);
                            l1.Dispose();
                            l2.Dispose();
                            l3.Dispose();
                            l4.Dispose();
                        }

                        // HRDB 배너
                        drawbanner(aeccProfileView, val_vertscale, ref warOriginBand, bBold, wd);
                    }
                }
            }

            // 배너가 그려졌다면 bExplodeCommandCheck = true
            if (bret)
            {
                // The flag is set only when this call did its own drawing. It is not cleared here
                // when the call returns false.
                MyPlugin.acrxEntryPoint.bExplodeCommandCheck = true;
            }

            // true means the overrule handled the drawing, and false leaves the view to its normal
            // display.
            return bret;
        }

        /// <summary>
        /// 치수 스타일 스케일과 1000배를 적용한 값
        /// </summary>
        /// <param name="val"></param>
        /// <returns></returns>
        private double processunits(double val)
        {
            // Worked example: with dimscale 1, a text height of 2.5 becomes 2.5 * 1 * 1000 = 2500
            // drawing units.
            val = (val * dimscale * 1000.0);
            return val;
        }

        /// <summary>
        /// Unlike processunits there is no factor of 1000. For example, processscale(5) with
        /// dimscale 100 gives 500.
        /// </summary>
        private double processscale(double val)
        {
            val = (val * dimscale);
            return val;
        }
    }
}
