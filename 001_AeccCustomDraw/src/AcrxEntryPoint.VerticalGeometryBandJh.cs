/*
 * Draws the vertical geometry band of a profile view during world drawing: a title block with five
 * row labels, then, for each vertical curve of the finished ground profile, a circle at every
 * interior PVI inside the view and small markers at the curve's begin and end stations, then the
 * straight runs between them. A station becomes an X position as station minus the converted view
 * start plus the band origin X, and every item sits half a band height above the band origin Y.
 * The style lookups write the text height and number format back into fields of the passed
 * AcrxEntryPoint, and the later formatting reads them from there. A first pass draws the markers
 * and counts them; the counts then decide whether grade labels or plain connecting lines fill the
 * gaps.
 */
using Autodesk.AECC.Interop.Land;
using AeccCustomDraw.Logic;
using System;

namespace AeccCustomDraw {
    public partial class AcrxEntryPoint : Autodesk.AutoCAD.GraphicsInterface.DrawableOverrule
    {
        /// <summary>
        /// Static, so all shared state goes through the acrxEntryPoint argument. It returns early,
        /// with only the title drawn, when the alignment has no existing ground profile or when the
        /// band's first profile is missing or is not finished ground.
        /// </summary>
        private static void drawjudansenkei1(AeccDisplayOrientation viewMode, IAeccProfileView profileView, int nBandIndex,
            Autodesk.AutoCAD.Geometry.Point3d varOriginBand, string titletxt, bool Is2009,
            Autodesk.AutoCAD.GraphicsInterface.WorldDraw wd, AcrxEntryPoint acrxEntryPoint)
        {
            IAeccProfileView pPV = profileView;
            AeccAlignment pAl = pPV.Parent;
            IAeccStationEquations pSEs = pAl.StationEquations;

            double Staa, Stab;

            // This starting value is overwritten from the band style height below; from then on it
            // is the band height that scales every marker size and vertical offset.
            double g_varTextHeight = acrxEntryPoint.bandx;
            Staa = pPV.StationStart;
            Stab = pPV.StationEnd;

            acrxEntryPoint.getBackSta(Stab, ref pSEs, false);
            acrxEntryPoint.getBackSta1(Staa, ref pSEs, false);

            // Only these returned values are kept: the view's start and end stations as converted
            // by getBackSta1 and getBackSta.
            Staa = acrxEntryPoint.getBackSta1(Staa, ref pSEs);
            Stab = acrxEntryPoint.getBackSta(Stab, ref pSEs);

            // Staa1 keeps the converted view start for good, because Staa is later clamped to the
            // profile's start. Every X position is measured from Staa1, so changing Staa does not
            // move anything already placed.
            double Staa1 = Staa;

            Autodesk.AutoCAD.Geometry.Point3d varOriginBandf = varOriginBand;

            AeccProfileViewBandSetItem pBSI = pPV.BandSet.Item(nBandIndex);
            double nHeight = 0;
            nHeight = pBSI.BandStyle.Height;
            // Example: if processunits gives 20, the PVI circle radius is 20 * 9 / 20 = 9, the
            // begin and end marker radius is 20 * 1.5 / 20 = 1.5, and every marker sits 10 above
            // the band origin Y.
            g_varTextHeight = acrxEntryPoint.processunits(nHeight);

            IAeccDisplayStyle pDSP = null;
            IAeccDisplayStyle pDST = null;
            IAeccDisplayStyle pDSM = null;
            IAeccBandTitleStyle pBTS = null;
            IAeccProfile pPF1 = null;
            IAeccProfile pPF2 = null;

            // Fills the display styles, title style, title text and the band's two profiles by
            // reference. Only pDSM, titletxt and pPF1 are read later, and pDSM must not come back
            // null because its Layer is read next.
            acrxEntryPoint.getBandCommonStyle(profileView, nBandIndex, ref pDSP, ref pDST, ref pDSM, ref pBTS, ref titletxt, ref pPF1, ref pPF2);


            string stext = string.Empty;

            // Every object in this band goes on this layer.
            string keyL = pDSM.Layer;

            // 256 is the AutoCAD ByLayer colour index, and it stays in use unless getBandStyle
            // changes it.
            int keyColor = 256;
            double heights = acrxEntryPoint.bandtxtheight;
            string formas = acrxEntryPoint.dbstrForm;
            acrxEntryPoint.getBandStyle(profileView, "verticalgeometry",
                acrxEntryPoint.bandName, ref keyColor, ref heights, ref formas);

            // Written back into the shared fields because everything below reads bandtxtheight and
            // dbstrForm from the instance, not from these locals.
            acrxEntryPoint.bandtxtheight = heights;
            acrxEntryPoint.dbstrForm = formas;

            //title
            Autodesk.AutoCAD.Geometry.Point3d titlepoint = new Autodesk.AutoCAD.Geometry.Point3d(0, 0, 0);

            // In the Is2009 branch, GetTitleBox returns the title anchor and may move the band
            // origin through the ref argument. The origin X is then reset to the view X of the
            // converted start station at elevation 0, keeping the returned Y and Z, so that a
            // station of Staa1 lands exactly on the origin.
            if (Is2009)
            {
                Autodesk.AutoCAD.Geometry.Point3d point1 = new Autodesk.AutoCAD.Geometry.Point3d();
                Autodesk.AutoCAD.Geometry.Point3d point2 = new Autodesk.AutoCAD.Geometry.Point3d();
                Autodesk.AutoCAD.Geometry.Point3d point3 = new Autodesk.AutoCAD.Geometry.Point3d();
                Autodesk.AutoCAD.Geometry.Point3d point4 = new Autodesk.AutoCAD.Geometry.Point3d();

                titlepoint = acrxEntryPoint.GetTitleBox(pPV, nBandIndex, ref varOriginBandf, true,
                    ref point1, ref point2, ref point3, ref point4, wd);


                double vx, vy;
                object evalBandGroup;

                profileView.FindXYAtStationAndElevation(Staa1, 0, out vx, out vy, out evalBandGroup);
                varOriginBandf = new Autodesk.AutoCAD.Geometry.Point3d(vx, varOriginBandf.Y, varOriginBandf.Z);
            }
            else
            {
                // DrawObiFrame draws the frame, returns the title anchor and can move the band
                // origin through the ref argument.
                titlepoint = acrxEntryPoint.DrawObiFrame(profileView, nBandIndex, ref varOriginBandf, wd, 3);
            }

            int ascc = -1;
            // Reads an MText colour code from the title text. Example: for "\C3;Title" the search
            // finds index 0, the remainder is "3;Title", the semicolon is at 1, so coloridx
            // becomes 3. With no "\C", or no ";" after it, the colour stays 256. int.Parse throws
            // if the text between them is not an integer.
            ascc = titletxt.IndexOf("\\C");
            int coloridx = 256;
            if (ascc >= 0)
            {
                int ascc1 = -1;
                string Mtext1 = titletxt.Substring(ascc + 2);
                ascc1 = Mtext1.IndexOf(";");
                if (ascc1 >= 0)
                {
                    coloridx = int.Parse(Mtext1.Substring(0, ascc1));
                }
            }


            // The title uses the title's own colour for both circle and lines, and the same radius
            // ratios as the PVI markers. This keeps its columns in line with the data rows.
            AeccCustomDraw.Logic.CGPObject cgpobjtitle = new AeccCustomDraw.Logic.CGPObject
            {
                LayerName = keyL, 
                LargeRadius = g_varTextHeight * 9 / 20,
                SmallRadius = g_varTextHeight * 1.5 / 20, 
                Flag1 = true, Flag2 = false, 
                TextHeight = acrxEntryPoint.bandtxtheight, CircleCenterPoint = titlepoint, 
                CircleColor = (ushort)coloridx, LineColor = (ushort)coloridx,
                BlockTableRecord = new Autodesk.AutoCAD.DatabaseServices.BlockTableRecord()
            };

            // The five labels name the rows that each PVI marker fills: slot 0 PVI elevation, 1
            // radius, 2 grade, 3 station, 4 curve length. Slots 5 and 6 of the data objects hold
            // the outgoing grade and the second station text, and have no title label.
            cgpobjtitle.ShowString[0] = "交点高";
            cgpobjtitle.ShowString[1] = "曲線半径";
            cgpobjtitle.ShowString[2] = "勾配";
            cgpobjtitle.ShowString[3] = "測点";
            cgpobjtitle.ShowString[4] = "曲線長";
            cgpobjtitle.Create(wd);

            AeccProfiles pPFs = pAl.Profiles;
            int nCount2 = 0;
            // Checks that the alignment has at least one existing ground profile. Without one, the
            // band keeps only its title.
            for (int i = 0; i < pPFs.Count; i++)
            {
                if (pPFs.Item(i).Type == AeccProfileType.aeccExistingGround)
                {
                    nCount2 = 1;
                    break;
                }
            }

            if (nCount2 == 0)
            {
                return;
            }


            int k0 = 0, k1 = 0, k2 = 0;
            double k1bj = 0, k2bj = 0;
            double staastaa = 0, stabstab = 0;
            

            IAeccProfile pPF2f;
            // Only a finished ground profile is annotated. A null first profile, or one of any
            // other type, ends the method after the title.
            if (pPF1 != null)
            {
                var pPFType2 = pPF1.Type;
                if (pPFType2 != AeccProfileType.aeccFinishedGround)
                {
                    return;
                }
                else
                {
                    pPF2f = pPF1;
                }
            }
            else
            {
                return;
            }

            //PVI
            IAeccProfilePVIs pPVIs = pPF2f.PVIs;
            int iPVIcount = 0;
            iPVIcount = pPVIs.Count;

            // The profile's own station range. It is used to clamp the view range inside the loop,
            // so markers are never placed past the profile's ends.
            staastaa = pPF2f.StartingStation;
            stabstab = pPF2f.EndingStation;

            // First pass: for each PVI that is a curve, it draws the PVI circle, the begin marker
            // and the end marker when each lies inside the view. It counts them in k0, k1 and k2,
            // and keeps the last begin and end stations in k1bj and k2bj for the straight runs
            // drawn afterwards.
            for (int i2 = 0; i2 < iPVIcount; i2++)
            {
                var pPVI = pPVIs.Item(i2);
                if (pPVI is IAeccProfilePVICurve)
                {
                    IAeccProfilePVICurve pPVIco = (IAeccProfilePVICurve)pPVI;

                    double eleFrom = 0, eleTo = 0;
                    double curvecancel1, curveconfirm1, eleVPI = 0, vrad1 = 0;

                    if (pPVIco != null)
                    {
                        // Copies the same six values from whichever curve interface matches. The
                        // names eleFrom and eleTo hold the begin and end stations, not elevations.
                        // For an asymmetric curve, VerticalLength1 goes into the radius slot. Any
                        // other curve type is skipped entirely, so it is not counted.
                        var pAeccProfilePVICurveType = pPVIco.EntityType;
                        if (pAeccProfilePVICurveType == AeccProfilePVICurveType.aeccParabola)
                        {
                            IAeccProfilePVICurveParabolic curvepara = (IAeccProfilePVICurveParabolic)pPVIco;
                            eleFrom = curvepara.BeginStation;
                            eleTo = curvepara.EndStation;
                            curvecancel1 = curvepara.GradeIn;
                            curveconfirm1 = curvepara.GradeOut;
                            eleVPI = curvepara.Elevation;
                            vrad1 = curvepara.Radius;
                        }
                        else if (pAeccProfilePVICurveType == AeccProfilePVICurveType.aeccProfileArc)
                        {
                            IAeccProfilePVICurveCircular curvecir = (IAeccProfilePVICurveCircular)pPVIco;
                            eleFrom = curvecir.BeginStation;
                            eleTo = curvecir.EndStation;
                            curvecancel1 = curvecir.GradeIn;
                            curveconfirm1 = curvecir.GradeOut;
                            eleVPI = curvecir.Elevation;
                            vrad1 = curvecir.Radius;
                        }
                        else if (pAeccProfilePVICurveType == AeccProfilePVICurveType.aeccAsymmetric)
                        {
                            IAeccProfilePVICurveAsymmetric curveasy = (IAeccProfilePVICurveAsymmetric)pPVIco;
                            eleFrom = curveasy.BeginStation;
                            eleTo = curveasy.EndStation;
                            curvecancel1 = curveasy.GradeIn;
                            curveconfirm1 = curveasy.GradeOut;
                            eleVPI = curveasy.Elevation;
                            vrad1 = curveasy.VerticalLength1;
                        }
                        else
                        {
                            continue;
                        }

                    }
                    else
                    {
                        curvecancel1 = pPVI.GradeIn;
                        curveconfirm1 = pPVI.GradeOut;
                        eleVPI = pPVI.Elevation;
                    }


                    // The clamping only happens inside the loop, so with no curve PVI Staa and
                    // Stab stay as the converted view range.
                    if (Staa < staastaa)
                    {
                        Staa = staastaa;
                    }
                    if (Stab > stabstab)
                    {
                        Stab = stabstab;
                    }




                    var pProfilePVI = pPVIs.Item(i2);
                    string Mtext, Mtext1 = string.Empty;

                    double sta;



                    sta = pProfilePVI.Station;
                    var ele = pProfilePVI.Elevation;

                    // The first and last PVIs get no circle and are not counted in k0, even when
                    // they lie inside the view.
                    if (sta >= Staa && sta <= Stab)
                    {
                        if (i2 == 0 || i2 == iPVIcount - 1)
                        {
                            continue;
                        }
                        else
                        {
                            k0 = k0 + 1;

                            AeccCustomDraw.Logic.CGPObject cgpobjpvi = new AeccCustomDraw.Logic.CGPObject
                            {
                                LayerName = keyL, CircleColor = (ushort)keyColor, LineColor = (ushort)keyColor, LargeRadius = g_varTextHeight * (9.0 / 20.0), 
                                SmallRadius = g_varTextHeight * (1.5 / 20.0), TextHeight = acrxEntryPoint.bandtxtheight, IsData = true,
                                BlockTableRecord = new Autodesk.AutoCAD.DatabaseServices.BlockTableRecord()
                            };


                            // dbstrForm is a composite format string taken from the band style, so
                            // it must contain a {0} placeholder or the value is not shown.
                            Mtext = string.Format(acrxEntryPoint.dbstrForm, eleVPI);
                            cgpobjpvi.ShowString[0] = Mtext;

                            // The circle shows grade magnitudes only; these flags carry the
                            // direction. True means the grade is zero or rising, false means it is
                            // falling.
                            cgpobjpvi.Flag1 = (curvecancel1 < 0) ? false : true;
                            cgpobjpvi.Flag2 = (curveconfirm1 < 0) ? false : true;


                            if (pPVIco == null)
                            {
                                Mtext = string.Format(acrxEntryPoint.dbstrForm, 0);
                                cgpobjpvi.ShowString[1] = Mtext;
                                cgpobjpvi.ShowString[4] = Mtext;
                            }
                            else
                            {
                                Mtext = string.Format(acrxEntryPoint.dbstrForm, vrad1);
                                cgpobjpvi.ShowString[1] = Mtext;
                                // The curve length is the begin-to-end station span. Example:
                                // begin 180 and end 220 give 40 formatted with dbstrForm.
                                Mtext = string.Format(acrxEntryPoint.dbstrForm, (eleTo - eleFrom));
                                cgpobjpvi.ShowString[4] = Mtext;
                            }
                            // P3 multiplies by 100 and shows three decimals with the culture's
                            // percent sign, so an incoming grade of -0.0125 is shown as 1.250 with
                            // a percent sign.
                            Mtext = string.Format("{0:P3}", Math.Abs(curvecancel1));
                            cgpobjpvi.ShowString[2] = Mtext;

                            Mtext = string.Format("{0:P3}", Math.Abs(curveconfirm1));
                            cgpobjpvi.ShowString[5] = Mtext;


                            // The station is converted with getAheadSta and then split by
                            // sokudenwakeview into two texts, which go to slots 3 and 6.
                            acrxEntryPoint.sokudenwakeview(acrxEntryPoint.getAheadSta(sta, ref pSEs), ref Mtext, ref Mtext1);
                            cgpobjpvi.ShowString[3] = Mtext;
                            cgpobjpvi.ShowString[6] = Mtext1;

                            // Example: with Staa1 = 100, origin X = 500 and a PVI at station 250,
                            // the circle centre X is 650. With a band height of 20, its Y is the
                            // origin Y plus 10.
                            cgpobjpvi.CircleCenterPoint = new Autodesk.AutoCAD.Geometry.Point3d((sta - Staa1 + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0);
                            cgpobjpvi.Create(wd);
                        }
                    }


                    // Begin marker of the curve. Its text lists the profile elevation at the begin
                    // station, followed by the two station texts. It is drawn with IsLeftHatch
                    // false, while the end marker below uses true.
                    if (pPVIco != null && eleFrom >= Staa && eleFrom <= Stab)
                    {
                        k1 = k1 + 1;
                        // Only the last in-view begin station survives the loop; the straight runs
                        // below use it.
                        k1bj = eleFrom;
                        AeccCustomDraw.Logic.CGPCirLine cgpobjrad = new AeccCustomDraw.Logic.CGPCirLine
                        {
                            LayerName = keyL, Color = (ushort)keyColor
                        };

                        double Elevationq = 0.0;
                        // ElevationAt gives the elevation on the finished ground profile at the
                        // curve's begin station.
                        Elevationq = pPF2f.ElevationAt(eleFrom);

                        Mtext = string.Format(acrxEntryPoint.dbstrForm, Elevationq);
                        cgpobjrad.ShowTxt.Clear();
                        cgpobjrad.ShowTxt.Add(Mtext);

                        acrxEntryPoint.sokudenwakeview(acrxEntryPoint.getAheadSta(eleFrom, ref pSEs), ref Mtext, ref Mtext1);

                        cgpobjrad.ShowTxt.Add(Mtext);
                        cgpobjrad.ShowTxt.Add(Mtext1);


                        cgpobjrad.Radius = g_varTextHeight * (1.5 / 20.0);
                        cgpobjrad.IsLeftHatch = false;
                        // The line length of half the band height matches the vertical offset used
                        // for every marker centre.
                        cgpobjrad.LineLength = g_varTextHeight / 2;
                        cgpobjrad.TextHeight = acrxEntryPoint.bandtxtheight;
                        cgpobjrad.Outpos = new Autodesk.AutoCAD.Geometry.Point3d((eleFrom - Staa1 + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0);
                        cgpobjrad.BlockTableRecord = new Autodesk.AutoCAD.DatabaseServices.BlockTableRecord();
                        cgpobjrad.Create(wd);
                    }
                    // End marker, built the same way as the begin marker but at the curve's end
                    // station and with IsLeftHatch set to true.
                    if (pPVIco != null && eleTo >= Staa && eleTo <= Stab)
                    {
                        k2 = k2 + 1;
                        // Only the last in-view end station survives the loop; the straight runs
                        // below use it.
                        k2bj = eleTo;
                        
                        AeccCustomDraw.Logic.CGPCirLine cgpobjrad = new AeccCustomDraw.Logic.CGPCirLine
                        {
                            LayerName = keyL, 
                            Color = (ushort)keyColor
                        };
                        double Elevationh = 0.0;
                        Elevationh = pPF2f.ElevationAt(eleTo);

                        Mtext = string.Format(acrxEntryPoint.dbstrForm, Elevationh);
                        cgpobjrad.ShowTxt.Clear();
                        cgpobjrad.ShowTxt.Add(Mtext);

                        acrxEntryPoint.sokudenwakeview(acrxEntryPoint.getAheadSta(eleTo, ref pSEs), ref Mtext, ref Mtext1);
                        cgpobjrad.ShowTxt.Add(Mtext);
                        cgpobjrad.ShowTxt.Add(Mtext1);

                        cgpobjrad.Radius = g_varTextHeight * (1.5 / 20.0);
                        cgpobjrad.IsLeftHatch = true;
                        cgpobjrad.LineLength = g_varTextHeight / 2;
                        cgpobjrad.TextHeight = acrxEntryPoint.bandtxtheight;
                        cgpobjrad.Outpos = new Autodesk.AutoCAD.Geometry.Point3d((eleTo - Staa1 + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0);
                        cgpobjrad.BlockTableRecord = new Autodesk.AutoCAD.DatabaseServices.BlockTableRecord();
                        cgpobjrad.Create(wd);
                    }
                }
            }

            // When no PVI circle was drawn, one grade label covers the visible straight. Which of
            // the four cases applies depends on whether a curve begin marker, a curve end marker,
            // both or neither fell in view.
            if (k0 == 0)
            {
                if (k1 == 0 && k2 == 0)
                {
                    // Neither marker is in view, so the grade comes from the elevations at the
                    // view ends. Example: Staa = 100 at elevation 10 and Stab = 300 at elevation
                    // 14 give i = 2.000 percent rising and L = 200.000M. If Stab equals Staa, the
                    // division by zero gives infinity or NaN.
                    double grade1 = 0.0, elevation1 = 0.0;
                    elevation1 = pPF2f.ElevationAt(Staa);
                    grade1 = (pPF2f.ElevationAt(Stab) - elevation1) / (Stab - Staa);
                    AeccCustomDraw.Logic.CGPObjXChild cgpjhg2 = new AeccCustomDraw.Logic.CGPObjXChild();
                    cgpjhg2.LayerName = keyL;
                    cgpjhg2.IneColor = (ushort)keyColor;
                    if (grade1 > 0)
                    {
                        cgpjhg2.IsLiftUp = true;
                    }
                    else
                    {
                        cgpjhg2.IsLiftUp = false;
                    }
                    double ceshishu1 = Stab - Staa;
                    cgpjhg2.TextHeight = acrxEntryPoint.bandtxtheight;
                    cgpjhg2.Radius = g_varTextHeight;
                    cgpjhg2.Length = ceshishu1;
                    cgpjhg2.Position = new Autodesk.AutoCAD.Geometry.Point3d((Staa - Staa1 + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0);
                    cgpjhg2.ShowString[0] = string.Format("i={0:P3}", grade1);
                    cgpjhg2.ShowString[1] = string.Format("L={0:F3}M", ceshishu1);

                    cgpjhg2.Create(wd);
                }
                else if (k2 == 0)
                {
                    double grade1 = 0.0, elevation1 = 0.0;
                    elevation1 = pPF2f.ElevationAt(Staa);
                    // Only a curve begin is in view, so the straight runs from the view start up
                    // to it. The label length stops one marker radius short so it does not cover
                    // the marker, but the L text shows the full station distance.
                    grade1 = (pPF2f.ElevationAt(k1bj) - elevation1) / (k1bj - Staa);
                    AeccCustomDraw.Logic.CGPObjXChild cgpjhg2 = new AeccCustomDraw.Logic.CGPObjXChild();
                    cgpjhg2.LayerName = keyL;
                    cgpjhg2.IneColor = (ushort)keyColor;
                    if (grade1 > 0)
                    {
                        cgpjhg2.IsLiftUp = true;
                    }
                    else
                    {
                        cgpjhg2.IsLiftUp = false;
                    }
                    double ceshishu1 = k1bj - Staa;
                    cgpjhg2.TextHeight = acrxEntryPoint.bandtxtheight;
                    cgpjhg2.Radius = g_varTextHeight;
                    cgpjhg2.Length = ceshishu1 - g_varTextHeight * (1.5 / 20.0);
                    cgpjhg2.Position = new Autodesk.AutoCAD.Geometry.Point3d((Staa - Staa1 + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0);
                    cgpjhg2.ShowString[0] = string.Format("i={0:P3}", grade1);
                    cgpjhg2.ShowString[1] = string.Format("L={0:F3}M", ceshishu1);
                    cgpjhg2.Create(wd);
                    // The rest of the band, from just past the begin marker to the view end, is a
                    // plain line. It is drawn only if that stretch is not empty.
                    if ((k1bj + g_varTextHeight * (1.5 / 20.0)) < Stab)
                    {
                        Autodesk.AutoCAD.Geometry.Point3d var20 = new Autodesk.AutoCAD.Geometry.Point3d((k1bj + g_varTextHeight * (1.5 / 20.0) - Staa1 + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0);
                        Autodesk.AutoCAD.Geometry.Point3d var21 = new Autodesk.AutoCAD.Geometry.Point3d((Stab - Staa1 + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0);
                        Autodesk.AutoCAD.DatabaseServices.Line line20 = new Autodesk.AutoCAD.DatabaseServices.Line(var20, var21);
                        line20.Layer = keyL;
                        line20.ColorIndex = (ushort)keyColor;
                        wd.Geometry.Draw(line20);
                    }
                }
                else if (k1 == 0)
                {
                    double grade1 = 0.0, elevation1 = 0.0;
                    // Only a curve end is in view, so the straight runs from it to the view end.
                    // The label starts one marker radius past the end marker, and its length is
                    // shortened by the same amount.
                    elevation1 = pPF2f.ElevationAt(k2bj);
                    grade1 = (pPF2f.ElevationAt(Stab) - elevation1) / (Stab - k2bj);
                    AeccCustomDraw.Logic.CGPObjXChild cgpjhg2 = new AeccCustomDraw.Logic.CGPObjXChild();
                    cgpjhg2.LayerName = keyL;
                    cgpjhg2.IneColor = (ushort)keyColor;
                    if (grade1 > 0)
                    {
                        cgpjhg2.IsLiftUp = true;
                    }
                    else
                    {
                        cgpjhg2.IsLiftUp = false;
                    }
                    double ceshishu1 = Stab - k2bj;
                    cgpjhg2.TextHeight = acrxEntryPoint.bandtxtheight;
                    cgpjhg2.Radius = g_varTextHeight;
                    cgpjhg2.Length = ceshishu1 - g_varTextHeight * (1.5 / 20.0); ;
                    cgpjhg2.Position = new Autodesk.AutoCAD.Geometry.Point3d((k2bj - Staa1 + g_varTextHeight * (1.5 / 20.0) + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0);
                    cgpjhg2.ShowString[0] = string.Format("i={0:P3}", grade1);
                    cgpjhg2.ShowString[1] = string.Format("L={0:F3}M", ceshishu1);
                    cgpjhg2.Create(wd);
                    // The plain line before the end marker starts at X offset 0, which is station
                    // Staa1. It is drawn only when the marker's left edge is past Staa.
                    if ((k2bj - g_varTextHeight * (1.5 / 20.0)) > Staa)
                    {
                        Autodesk.AutoCAD.Geometry.Point3d var20 = new Autodesk.AutoCAD.Geometry.Point3d((0 + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0);
                        Autodesk.AutoCAD.Geometry.Point3d var21 = new Autodesk.AutoCAD.Geometry.Point3d((k2bj - g_varTextHeight * (1.5 / 20.0) - Staa1 + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0);
                        Autodesk.AutoCAD.DatabaseServices.Line line20 = new Autodesk.AutoCAD.DatabaseServices.Line(var20, var21);
                        line20.Layer = keyL;
                        line20.ColorIndex = (ushort)keyColor;
                        wd.Geometry.Draw(line20);
                    }
                }
                else
                {
                    // A curve end and the next curve's begin are in view: the grade label covers
                    // the straight between their markers, and plain lines reach the view ends.
                    double grade1 = (pPF2f.ElevationAt(k1bj) - pPF2f.ElevationAt(k2bj)) / (k1bj - k2bj);
                    AeccCustomDraw.Logic.CGPObjXChild cgpjhg2 = new AeccCustomDraw.Logic.CGPObjXChild();
                    cgpjhg2.LayerName = keyL;
                    cgpjhg2.IneColor = (ushort)keyColor;
                    cgpjhg2.IsLiftUp = grade1 > 0;
                    double ceshishu1 = k1bj - k2bj;
                    cgpjhg2.TextHeight = acrxEntryPoint.bandtxtheight;
                    cgpjhg2.Radius = g_varTextHeight;
                    // Example: k2bj = 200, k1bj = 400 and a band height of 20 give a marker radius
                    // of 1.5. The label then starts at station 201.5 and is 197 long, while the
                    // text still reads L=200.000M.
                    cgpjhg2.Length = ceshishu1 - 2 * g_varTextHeight * (1.5 / 20.0);
                    cgpjhg2.Position = new Autodesk.AutoCAD.Geometry.Point3d((k2bj - Staa1 + g_varTextHeight * (1.5 / 20.0) + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0);
                    cgpjhg2.ShowString[0] = string.Format("i={0:P3}", grade1);
                    cgpjhg2.ShowString[1] = string.Format("L={0:F3}M", ceshishu1);
                    cgpjhg2.Create(wd);
                    // The first pair runs from the view start to just before the end marker; the
                    // second from just past the begin marker to the view end. A pair whose start
                    // is not below its end is skipped.
                    foreach (var (lineFrom, lineTo) in new[] { (Staa, k2bj - g_varTextHeight * (1.5 / 20.0)), (k1bj + g_varTextHeight * (1.5 / 20.0), Stab) })
                    {
                        if (lineFrom < lineTo)
                        {
                            Autodesk.AutoCAD.DatabaseServices.Line line20 = new Autodesk.AutoCAD.DatabaseServices.Line(new Autodesk.AutoCAD.Geometry.Point3d((lineFrom - Staa1 + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0), new Autodesk.AutoCAD.Geometry.Point3d((lineTo - Staa1 + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0));
                            line20.Layer = keyL;
                            line20.ColorIndex = (ushort)keyColor;
                            wd.Geometry.Draw(line20);
                        }
                    }
                }
            }
            else
            {
                // At least one PVI circle was drawn. This second pass walks the PVIs again and
                // joins consecutive markers with plain lines, leaving a gap of each marker's
                // radius around it.
                double last1 = 0.0;
                int h1 = 0;
                iPVIcount = 0;
                iPVIcount = pPVIs.Count;
                for (int i2 = 0; i2 < iPVIcount; i2++)
                {

                    var pPVI = pPVIs.Item(i2);
                    if (pPVI is IAeccProfilePVICurve)
                    {
                        IAeccProfilePVICurve pPVIco = (IAeccProfilePVICurve)pPVI;
                        IAeccProfilePVI pProfilePVI = pPVIs.Item(i2);

                        // Same type dispatch as the first pass, but only the begin and end
                        // stations are needed here. Curve types other than the three handled are
                        // skipped.
                        double staFrom = 0, staTo = 0, sta = 0;

                        if (pPVIco != null)
                        {
                            if (pPVIco.EntityType == AeccProfilePVICurveType.aeccParabola)
                            {
                                IAeccProfilePVICurveParabolic curvepara = (IAeccProfilePVICurveParabolic)pPVIco;
                                staFrom = curvepara.BeginStation;
                                staTo = curvepara.EndStation;
                            }
                            else if (pPVIco.EntityType == AeccProfilePVICurveType.aeccProfileArc)
                            {
                                IAeccProfilePVICurveCircular curvecir = (IAeccProfilePVICurveCircular)pPVIco;
                                staFrom = curvecir.BeginStation;
                                staTo = curvecir.EndStation;
                                
                            }
                            else if (pPVIco.EntityType == AeccProfilePVICurveType.aeccAsymmetric)
                            {
                                IAeccProfilePVICurveAsymmetric curveasy = (IAeccProfilePVICurveAsymmetric)pPVIco;
                                staFrom = curveasy.BeginStation;
                                staTo = curveasy.EndStation;
                            }
                            else
                            {
                                continue;
                            }

                        }
                        sta = pProfilePVI.Station;

                        // This pass draws for every curve PVI inside the view, including the first
                        // and last that the first pass skipped.
                        if (sta >= Staa && sta <= Stab)
                        {
                            if (pPVIco != null)
                            {
                                h1 = h1 + 1;

                                // When the curve begins inside the view, two lines are drawn: one
                                // from last1 to the begin marker's left edge, and one from its
                                // right edge to the PVI circle's left edge. Otherwise, one line
                                // runs from last1 straight to the circle.
                                if (staFrom >= Staa && staFrom <= Stab)
                                {
                                    Autodesk.AutoCAD.Geometry.Point3d var20 = new Autodesk.AutoCAD.Geometry.Point3d((last1 + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0);
                                    Autodesk.AutoCAD.Geometry.Point3d var21 = new Autodesk.AutoCAD.Geometry.Point3d((staFrom - g_varTextHeight * (1.5 / 20.0) - Staa1 + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0);
                                    Autodesk.AutoCAD.DatabaseServices.Line line20 = new Autodesk.AutoCAD.DatabaseServices.Line(var20, var21);
                                    line20.Layer = keyL;
                                    line20.ColorIndex = (ushort)keyColor;
                                    wd.Geometry.Draw(line20);

                                    Autodesk.AutoCAD.Geometry.Point3d var25 = new Autodesk.AutoCAD.Geometry.Point3d((staFrom + g_varTextHeight * (1.5 / 20.0) - Staa1 + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0);
                                    Autodesk.AutoCAD.Geometry.Point3d var26 = new Autodesk.AutoCAD.Geometry.Point3d((sta - g_varTextHeight * (9.0 / 20.0) - Staa1 + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0);
                                    Autodesk.AutoCAD.DatabaseServices.Line line25 = new Autodesk.AutoCAD.DatabaseServices.Line(var25, var26);
                                    line25.Layer = keyL;
                                    line25.ColorIndex = (ushort)keyColor;
                                    wd.Geometry.Draw(line25);
                                }
                                else
                                {
                                    Autodesk.AutoCAD.Geometry.Point3d var20 = new Autodesk.AutoCAD.Geometry.Point3d((last1 + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0);
                                    Autodesk.AutoCAD.Geometry.Point3d var21 = new Autodesk.AutoCAD.Geometry.Point3d((sta - g_varTextHeight * (9.0 / 20.0) - Staa1 + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0);
                                    Autodesk.AutoCAD.DatabaseServices.Line line20 = new Autodesk.AutoCAD.DatabaseServices.Line(var20, var21);
                                    line20.Layer = keyL;
                                    line20.ColorIndex = (ushort)keyColor;
                                    wd.Geometry.Draw(line20);
                                }

                                // When the curve ends inside the view, a line runs from the
                                // circle's right edge to the end marker's left edge. last1 then
                                // moves to the end marker's right edge, as an offset from Staa1,
                                // so the next PVI's line starts there. For example, with Staa1 =
                                // 100 and an end at 220 with radius 1.5, last1 becomes 121.5.
                                if (staTo >= Staa && staTo <= Stab)
                                {
                                    Autodesk.AutoCAD.Geometry.Point3d var25 = new Autodesk.AutoCAD.Geometry.Point3d((sta + g_varTextHeight * (9.0 / 20.0) - Staa1 + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0);
                                    Autodesk.AutoCAD.Geometry.Point3d var26 = new Autodesk.AutoCAD.Geometry.Point3d((staTo - g_varTextHeight * (1.5 / 20.0) - Staa1 + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0);
                                    Autodesk.AutoCAD.DatabaseServices.Line line25 = new Autodesk.AutoCAD.DatabaseServices.Line(var25, var26);
                                    line25.Layer = keyL;
                                    line25.ColorIndex = (ushort)keyColor;
                                    wd.Geometry.Draw(line25);

                                    last1 = staTo + g_varTextHeight * (1.5 / 20.0) - Staa1;
                                }
                                else
                                {
                                    // The curve runs past the view end, so the line goes to the
                                    // view end. No later point can fall in view and the band is
                                    // closed, so the method returns without the closing line.
                                    Autodesk.AutoCAD.Geometry.Point3d var25 = new Autodesk.AutoCAD.Geometry.Point3d((sta + g_varTextHeight * (9.0 / 20.0) - Staa1 + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0);
                                    Autodesk.AutoCAD.Geometry.Point3d var26 = new Autodesk.AutoCAD.Geometry.Point3d((Stab - Staa1 + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0);
                                    Autodesk.AutoCAD.DatabaseServices.Line line25 = new Autodesk.AutoCAD.DatabaseServices.Line(var25, var26);
                                    line25.Layer = keyL;
                                    line25.ColorIndex = (ushort)keyColor;
                                    wd.Geometry.Draw(line25);

                                    return;
                                }
                            }
                            else
                            {
                                if (sta >= Staa && sta <= Stab)
                                {
                                    if (i2 == 0 || i2 == iPVIcount - 1)
                                    {
                                        continue;
                                    }
                                    h1 = h1 + 1;
                                    
                                    Autodesk.AutoCAD.Geometry.Point3d var20 = new Autodesk.AutoCAD.Geometry.Point3d((last1 + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0);
                                    Autodesk.AutoCAD.Geometry.Point3d var21 = new Autodesk.AutoCAD.Geometry.Point3d((sta - g_varTextHeight * (9.0 / 20.0) - Staa1 + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0);
                                    Autodesk.AutoCAD.DatabaseServices.Line line20 = new Autodesk.AutoCAD.DatabaseServices.Line(var20, var21);
                                    line20.Layer = keyL;
                                    line20.ColorIndex = (ushort)keyColor;
                                    wd.Geometry.Draw(line20);

                                    last1 = sta + g_varTextHeight * (9.0 / 20.0) - Staa1;
                                }
                            }
                        }
                    }
                }
                // Closes the band from the last recorded line start to the view end. While last1
                // is still 0, nothing is drawn here.
                if (last1 > 0)
                {
                    if (last1 < Stab)
                    {
                        Autodesk.AutoCAD.Geometry.Point3d var20 = new Autodesk.AutoCAD.Geometry.Point3d((last1 + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0);
                        Autodesk.AutoCAD.Geometry.Point3d var21 = new Autodesk.AutoCAD.Geometry.Point3d((Stab - Staa1 + varOriginBandf.X), (g_varTextHeight / 2) + varOriginBandf.Y, 0);
                        Autodesk.AutoCAD.DatabaseServices.Line line20 = new Autodesk.AutoCAD.DatabaseServices.Line(var20, var21);
                        line20.Layer = keyL;
                        line20.ColorIndex = (ushort)keyColor;
                        wd.Geometry.Draw(line20);
                    }
                }
            }
        }
    }
}
