/*
 * Draws the vertical-geometry band of a Civil 3D profile view through the WorldDraw of a
 * DrawableOverrule. drawjudansenkei2 reads the view's station range, the band height and the band
 * styles through helper methods on the AcrxEntryPoint instance. It then walks the curve PVIs of
 * the band's finished-ground profile and places circle markers at the range ends and at each PVI
 * inside the range. Between neighbouring markers it draws a segment symbol labelled with a grade
 * and a length. The band text height and text style it resolves are written back onto the
 * instance, so later code that reads those fields sees the new values.
 */
using System;
using System.Windows.Forms;
using System.IO;

// Reactor
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

// Interop
using Autodesk.AECC.Interop.UiLand;
using Autodesk.AECC.Interop.Base;

using Autodesk.AECC.Interop.Land;

using Autodesk.AutoCAD.EditorInput;

using Autodesk.AutoCAD.ApplicationServices;

namespace AeccCustomDraw
{
    //首先实现一个自己的绘图对象类，该类必须继承自DrawableOverrule类。
    public partial class AcrxEntryPoint : Autodesk.AutoCAD.GraphicsInterface.DrawableOverrule
    {

        /// <summary>
        /// Draws one vertical-geometry band. X in the band is the station minus dbFirstSta plus the
        /// band origin X, so one station unit maps to one drawing unit. Every symbol sits at half
        /// the band height, with radius half the band height. It returns without drawing any
        /// markers if the alignment has no existing-ground profile, or if the band's profile is
        /// missing or not finished ground.
        /// </summary>
        private static void drawjudansenkei2(AeccDisplayOrientation viewMode, IAeccProfileView profileView, int nBandIndex, Autodesk.AutoCAD.Geometry.Point3d varOriginBand, string titletxt, bool Is2009, Autodesk.AutoCAD.GraphicsInterface.WorldDraw wd, AcrxEntryPoint acrxEntryPoint)
        {
            IAeccProfileView context_profileView = profileView as IAeccProfileView;
            // The profile view's parent is cast to an alignment, and that alignment supplies both
            // the station equations and the profile list used further down.
            IAeccAlignment context_alignment = context_profileView.Parent as IAeccAlignment;
            IAeccStationEquations context_stationEquations = context_alignment.StationEquations as IAeccStationEquations;

            //下面开始处理标尺的绘制数据
            double dbsta, dbEnd;
            double dbblank = acrxEntryPoint.bandx;
            dbsta = context_profileView.StationStart;
            dbEnd = context_profileView.StationEnd;

            // The view's start and end stations go through getBackSta1 and getBackSta together
            // with the alignment's station equations. Only the second pair of calls assigns its
            // results to dbsta and dbEnd.
            acrxEntryPoint.getBackSta(dbEnd, ref context_stationEquations, false);
            acrxEntryPoint.getBackSta1(dbsta, ref context_stationEquations, false);
            dbsta = acrxEntryPoint.getBackSta1(dbsta, ref context_stationEquations);
            dbEnd = acrxEntryPoint.getBackSta(dbEnd, ref context_stationEquations);

            // dbFirstSta keeps the unclamped range start as the zero of the band's X axis.
            // Clamping var_dbsta to the profile start later therefore shifts markers right rather
            // than moving the axis.
            double dbFirstSta = dbsta;

            Autodesk.AutoCAD.Geometry.Point3d varNewBandOrigin = varOriginBand;
            AeccProfileViewBandSetItem context_profileViewBandSetItem = context_profileView.BandSet.Item(nBandIndex);
            double dbHeight = 0.0;
            dbHeight = context_profileViewBandSetItem.BandStyle.Height;
            // The band style height, after processunits, becomes dbblank. Halving it gives both
            // the marker radius and the vertical centre line of the band.
            dbblank = acrxEntryPoint.processunits(dbHeight);

            IAeccDisplayStyle varDispstyle = null;
            IAeccDisplayStyle varDispstyle2 = null;
            IAeccDisplayStyle varDispstyle3 = null;
            IAeccBandTitleStyle varBandTitle = null;
            IAeccProfile varprofile = null;
            IAeccProfile varZeroProfile = null;
            // getBandCommonStyle fills the styles, the title text and the band's profiles by ref.
            // Only varDispstyle3 (for the layer) and varprofile are used afterwards.
            acrxEntryPoint.getBandCommonStyle(profileView, nBandIndex, ref varDispstyle, ref varDispstyle2, ref varDispstyle3, ref varBandTitle, ref titletxt, ref varprofile, ref varZeroProfile);
            string dbStr = String.Empty;
            string dbLayer = varDispstyle3.Layer;

            // The two branches place the band origin differently. One takes the drawing X of the
            // view start from the view itself. The other hands the origin by ref to DrawObiFrame,
            // which also draws into wd and can move the origin.
            if (Is2009)
            {
                double dbx, dby;
                object pObj;
                // Only the returned X is kept; the band origin's Y and Z stay as passed in.
                profileView.FindXYAtStationAndElevation(dbsta, 0, out dbx, out dby, out pObj);
                varNewBandOrigin = new Autodesk.AutoCAD.Geometry.Point3d(dbx, varNewBandOrigin.Y, varNewBandOrigin.Z);
            }
            else
            {
                acrxEntryPoint.DrawObiFrame(profileView, nBandIndex, ref varNewBandOrigin, wd, 7);
            }

            IAeccProfiles eprofiles;
            eprofiles = context_alignment.Profiles;

            int varExitFlag = 0;
            // This scan only checks that an existing-ground profile exists on the alignment. The
            // profile actually drawn comes from getBandCommonStyle.
            for (int i = 0; i < eprofiles.Count; i++)//找到地面线
            {
                if (eprofiles.Item((object)i).Type == AeccProfileType.aeccExistingGround)
                {
                    varExitFlag = 1;
                    break;
                }
            }
            if (varExitFlag == 0)
            {
                return;
            }
            int varColorIndex;
            // 256 is the starting colour index; getBandStyle may overwrite it together with the
            // font height and text style.
            varColorIndex = 256;
            double varFontHeight = acrxEntryPoint.bandtxtheight;
            string varTextStyle = acrxEntryPoint.dbstrForm;
            acrxEntryPoint.getBandStyle(profileView, "verticalgeometry", acrxEntryPoint.bandName, ref varColorIndex, ref varFontHeight, ref varTextStyle);
            // The resolved text height and text style are stored back on the shared instance, and
            // every symbol below reads bandtxtheight from there.
            acrxEntryPoint.bandtxtheight = varFontHeight;
            acrxEntryPoint.dbstrForm = varTextStyle;

            string str;
            str = "L=1000.000";
            double dbblankhalf;
            dbblankhalf = 1;
            Autodesk.AutoCAD.DatabaseServices.Extents2d varExt;
            varExt = AeccCustomDraw.Common.CADCommon.FromAcDbTextStyleAndExtents(str, acrxEntryPoint.bandtxtheight);
            double faketxtlenx;
            faketxtlenx = varExt.MaxPoint.X;//文字的宽度
            double dbdrawx;
            dbdrawx = varExt.MinPoint.X;

            double sta, elev;

            double var_dbsta;
            double var_dbEnd;
            var_dbsta = dbsta;
            var_dbEnd = dbEnd;
            IAeccProfile var_varprofile;
            // Only a finished-ground profile is drawn; any other type, or no profile, ends the
            // method with the frame (if drawn) but no markers.
            if (varprofile != null)
            {
                switch (varprofile.Type)
                {
                    case AeccProfileType.aeccFinishedGround:
                        var_varprofile = varprofile;//路面设计线
                        break;
                    default:
                        return;
                }
            }
            else
            {
                return;
            }
            IAeccProfilePVIs pvis;
            pvis = var_varprofile.PVIs;
            int j;
            j = pvis.Count;

            // The profile's own start and end stations bound the drawn range. Inside the loop
            // var_dbsta and var_dbEnd are clamped to them.
            double _BS;
            _BS = var_varprofile.StartingStation;
            double _ES;
            _ES = var_varprofile.EndingStation;

            // _tempSta1 holds the station of the previous processed PVI. _tempSta and _tempElev
            // hold the station and grade-out of the last PVI that got a marker. _drawCount counts
            // markers placed.
            double _tempSta1 = var_dbsta, _tempSta = 0, _drawCount = 0, _tempElev = 0;

            // _mflag and _msta record the first PVI past the range end. _mtempgrade1 holds the
            // grade entering that PVI. _mtempgrade2 holds the previous PVI's grade-out.
            int _mflag = 0;
            double _msta = 0;
            // _asflag counts PVIs before the range start. _aElev holds a station, not an
            // elevation: that of the last such PVI. _aselev holds its grade-out.
            int _asflag = 0;
            double _mtempgrade1 = 0;
            double _aselev = 0;
            double _aElev = 0;
            double _mtempgrade2 = 0;
            double var_grade1, var_grade2;
            // _index starts at -1 so the first processed PVI gets index 0. Skipped PVIs do not
            // advance it.
            int _index = -1;

            IAeccProfilePVI var_profilePVI;
            for (int p = 0; p < j; p++)
            {
                IAeccProfilePVICurve var_profilePVICurve;
                AeccProfilePVICurveType varEntityType;
                var_profilePVI = pvis.Item(p);
                // Only PVIs that are IAeccProfilePVICurve are processed; any other PVI leaves
                // every tracking variable unchanged.
                if (var_profilePVI != null && (var_profilePVI is IAeccProfilePVICurve))
                {
                    var_profilePVICurve = (var_profilePVI as IAeccProfilePVICurve);
                    if (var_profilePVICurve == null)
                    {
                        var_grade1 = var_profilePVI.GradeIn;
                        var_grade2 = var_profilePVI.GradeOut;
                    }
                    else
                    {
                        // Parabolic, circular and asymmetric curves each give their own GradeIn
                        // and GradeOut. Any other curve type is skipped by the continue below.
                        varEntityType = var_profilePVICurve.EntityType;
                        if (varEntityType == AeccProfilePVICurveType.aeccParabola)
                        {
                            IAeccProfilePVICurveParabolic var_parabolPVI;
                            var_parabolPVI = (IAeccProfilePVICurveParabolic)var_profilePVICurve;
                            double _ParBS = var_parabolPVI.BeginStation;
                            double _ParES = var_parabolPVI.EndStation;
                            double _ParBE = var_parabolPVI.BeginElevation;
                            double _ParEE = var_parabolPVI.EndElevation;
                            var_grade1 = var_parabolPVI.GradeIn;
                            var_grade2 = var_parabolPVI.GradeOut;
                        }
                        else if (varEntityType == AeccProfilePVICurveType.aeccProfileArc)
                        {
                            IAeccProfilePVICurveCircular var_circularPVI;
                            var_circularPVI = (IAeccProfilePVICurveCircular)var_profilePVICurve;
                            double _CirBS = var_circularPVI.BeginStation;
                            double _CirES = var_circularPVI.EndStation;
                            double _CirBE = var_circularPVI.BeginElevation;
                            double _CirEE = var_circularPVI.EndElevation;
                            var_grade1 = var_circularPVI.GradeIn;
                            var_grade2 = var_circularPVI.GradeOut;
                        }
                        else if (varEntityType == AeccProfilePVICurveType.aeccAsymmetric)
                        {
                            IAeccProfilePVICurveAsymmetric var_asymLPVI;
                            var_asymLPVI = (IAeccProfilePVICurveAsymmetric)var_profilePVICurve;
                            double _AsymBS = var_asymLPVI.BeginStation;
                            double _AsymES = var_asymLPVI.EndStation;
                            double _AsymBE = var_asymLPVI.BeginElevation;
                            double _AsymEE = var_asymLPVI.EndElevation;
                            var_grade1 = var_asymLPVI.GradeIn;
                            var_grade2 = var_asymLPVI.GradeOut;
                        }
                        else
                        {
                            continue;
                        }
                    }

                    // Clamping runs inside the loop, so it only takes effect once at least one
                    // curve PVI is processed. Repeating it gives the same result each time.
                    if (var_dbsta < _BS)
                    {
                        var_dbsta = _BS;
                    }
                    if (var_dbEnd > _ES)
                    {
                        var_dbEnd = _ES;
                    }

                    // Before the first processed PVI, the "previous station" starts at the clamped
                    // range start.
                    if (_index == -1)
                        _tempSta1 = var_dbsta;

                    _index++;
                    sta = var_profilePVI.Station;
                    elev = var_profilePVI.Elevation;

                    // Only the first PVI past the end is recorded. Its incoming grade is its own
                    // GradeIn when it is the first processed PVI, and otherwise the previous PVI's
                    // grade-out. That value is read here before _mtempgrade2 is updated at the end
                    // of this iteration.
                    if (sta > var_dbEnd && _mflag == 0)
                    {
                        _msta = sta;
                        _mflag++;
                        if (_index == 0)
                        {
                            _mtempgrade1 = var_grade1;
                        }
                        else
                        {
                            _mtempgrade1 = _mtempgrade2;
                        }
                    }
                    // Each PVI before the start overwrites these values, so the last one before
                    // the range wins.
                    if (sta < var_dbsta)
                    {
                        _aElev = sta;
                        _asflag++;
                        _aselev = var_grade2;
                    }

                    // The first counted point on or inside the range puts a start circle at the
                    // clamped range start.
                    if (_drawCount == 0 && sta >= var_dbsta && sta <= var_dbEnd)
                    {
                        new AeccCustomDraw.Logic.CGPObjectHKEx
                        {
                            LayerName = dbLayer,
                            IneColor = (ushort)varColorIndex,
                            DrawType = 0,
                            CircleType = 0,
                            Radius = dbblank / 2,
                            Position = new Autodesk.AutoCAD.Geometry.Point3d(var_dbsta - dbFirstSta + varNewBandOrigin.X, dbblank / 2 + varNewBandOrigin.Y, 0.0),
                            TextHeight = acrxEntryPoint.bandtxtheight
                        }.Create(wd);
                        _drawCount++;

                        _tempElev = var_grade2;
                        _tempSta = var_dbsta;
                    }
                    // A PVI strictly inside the range, or exactly at its end, gets a circle plus a
                    // segment from the previous marker. A PVI exactly at the start gets only the
                    // start circle above.
                    if (sta > var_dbsta && sta <= var_dbEnd)//中间的变坡点
                    {
                        AeccCustomDraw.Logic.CGPObjectHKEx var_s1 = new AeccCustomDraw.Logic.CGPObjectHKEx();
                        var_s1.LayerName = dbLayer;
                        var_s1.IneColor = (ushort)varColorIndex;
                        var_s1.DrawType = 0;
                        var_s1.Radius = dbblank / 2;
                        var_s1.Position = new Autodesk.AutoCAD.Geometry.Point3d((double)(sta - dbFirstSta + varNewBandOrigin.X), dbblank / 2 + varNewBandOrigin.Y, 0.0);
                        var_s1.TextHeight = acrxEntryPoint.bandtxtheight;
                        // For the first processed PVI the segment runs from the clamped start and
                        // uses this PVI's GradeIn. Example: a range starting at 0 with a first PVI
                        // at 100 and GradeIn 0.01 gives labels "I=1.000 %" (format P multiplies by
                        // 100) and "L=100.000M".
                        if (_index == 0)
                        {
                            AeccCustomDraw.Logic.CGPObjectHKEx varSymb = new AeccCustomDraw.Logic.CGPObjectHKEx();
                            varSymb.LayerName = dbLayer;
                            varSymb.IneColor = (ushort)varColorIndex;
                            varSymb.DrawType = 1;
                            varSymb.ShowString[0] = String.Empty;
                            varSymb.ShowString[1] = String.Empty;
                            varSymb.Radius = dbblank / 2;
                            varSymb.Position = new Autodesk.AutoCAD.Geometry.Point3d(0, dbblank / 2 + varNewBandOrigin.Y, 0);//原始值oldY
                            varSymb.Position1 = new Autodesk.AutoCAD.Geometry.Point3d(0, dbblank / 2 + varNewBandOrigin.Y, 0);
                            varSymb.TextHeight = acrxEntryPoint.bandtxtheight;
                            varSymb.Position = new Autodesk.AutoCAD.Geometry.Point3d((double)(var_dbsta - dbFirstSta) + varNewBandOrigin.X, varSymb.Position.Y, varSymb.Position.Z);
                            varSymb.Position1 = new Autodesk.AutoCAD.Geometry.Point3d((double)(sta - dbFirstSta) + varNewBandOrigin.X, varSymb.Position1.Y, varSymb.Position1.Z);
                            varSymb.ShowString[0] = String.Format("I={0:P3}", var_grade1);
                            varSymb.ShowString[1] = String.Format("L={0:F3}M", sta - var_dbsta);
                            varSymb.Create(wd);
                        }
                        else
                        {
                            AeccCustomDraw.Logic.CGPObjectHKEx varSymb = new AeccCustomDraw.Logic.CGPObjectHKEx();
                            varSymb.LayerName = dbLayer;
                            varSymb.IneColor = (ushort)varColorIndex;
                            varSymb.DrawType = 1;
                            varSymb.ShowString[0] = "";
                            varSymb.ShowString[1] = "";
                            varSymb.Radius = dbblank / 2;
                            varSymb.Position = new Autodesk.AutoCAD.Geometry.Point3d(0, dbblank / 2 + varNewBandOrigin.Y, 0);//原始值oldY
                            varSymb.Position1 = new Autodesk.AutoCAD.Geometry.Point3d(0, dbblank / 2 + varNewBandOrigin.Y, 0);
                            varSymb.TextHeight = acrxEntryPoint.bandtxtheight;
                            // For later PVIs the segment starts at the previous PVI if that lies
                            // in [start, end). Otherwise it starts at the clamped range start.
                            if (_tempSta1 >= var_dbsta && _tempSta1 < var_dbEnd)
                            {
                                varSymb.Position = new Autodesk.AutoCAD.Geometry.Point3d(_tempSta1 - dbFirstSta + varNewBandOrigin.X, varSymb.Position.Y, varSymb.Position.Z);
                                varSymb.Position1 = new Autodesk.AutoCAD.Geometry.Point3d(sta - dbFirstSta + varNewBandOrigin.X, varSymb.Position1.Y, varSymb.Position1.Z);
                            }
                            else
                            {
                                varSymb.Position = new Autodesk.AutoCAD.Geometry.Point3d(var_dbsta - dbFirstSta + varNewBandOrigin.X, varSymb.Position.Y, varSymb.Position.Z);
                                varSymb.Position1 = new Autodesk.AutoCAD.Geometry.Point3d(sta - dbFirstSta + varNewBandOrigin.X, varSymb.Position1.Y, varSymb.Position1.Z);
                            }
                            // The label uses the previous PVI's grade-out, and the length is
                            // measured from the previous PVI's station even when the drawn segment
                            // begins at the range start.
                            varSymb.ShowString[0] = String.Format("I={0:P3}", _mtempgrade2);
                            varSymb.ShowString[1] = String.Format("L={0:F3}M", sta - _tempSta1);
                            varSymb.Create(wd);
                        }

                        // The segment symbol is created before this PVI's circle.
                        var_s1.Create(wd);
                        _drawCount++;
                        _tempElev = var_grade2;
                        _tempSta = sta;
                    }
                    // These two values are updated for every processed PVI, inside or outside the
                    // range. They feed the next iteration's segment and the _mflag check.
                    _tempSta1 = sta;
                    _mtempgrade2 = var_grade2;
                }
            }
            // This closes the band. If any marker was drawn and the last one lies before the end,
            // an end circle (CircleType 2) and a final segment are drawn. Example: with a last
            // marker at 300 with grade-out -0.01 and an end of 500, the segment runs 300 to 500
            // and is labelled "I=-1.000 %" and "L=200.000M".
            if (_drawCount > 0 && _tempSta < var_dbEnd)
            {
                new AeccCustomDraw.Logic.CGPObjectHKEx
                {
                    LayerName = dbLayer,
                    IneColor = (ushort)varColorIndex,
                    DrawType = 0,
                    CircleType = 2,
                    Radius = dbblank / 2,
                    Position = new Autodesk.AutoCAD.Geometry.Point3d((double)(var_dbEnd - dbFirstSta) + varNewBandOrigin.X, dbblank / 2 + varNewBandOrigin.Y, 0.0),
                    TextHeight = acrxEntryPoint.bandtxtheight
                }.Create(wd);

                AeccCustomDraw.Logic.CGPObjectHKEx varSymb = new AeccCustomDraw.Logic.CGPObjectHKEx()
                {
                    LayerName = dbLayer,
                    IneColor = (ushort)varColorIndex,
                    DrawType = 1
                };
                varSymb.ShowString[0] = String.Empty;
                varSymb.ShowString[1] = String.Empty;

                varSymb.Radius = dbblank / 2;
                varSymb.Position = new Autodesk.AutoCAD.Geometry.Point3d((double)(_tempSta - dbFirstSta) + varNewBandOrigin.X, dbblank / 2 + varNewBandOrigin.Y, 0.0);
                varSymb.TextHeight = acrxEntryPoint.bandtxtheight;
                varSymb.Position1 = new Autodesk.AutoCAD.Geometry.Point3d((double)(var_dbEnd - dbFirstSta) + varNewBandOrigin.X, dbblank / 2 + varNewBandOrigin.Y, 0.0);
                varSymb.ShowString[0] = String.Format("I={0:P3}", _tempElev);
                varSymb.ShowString[1] = String.Format("L={0:F3}M", var_dbEnd - _tempSta);
                varSymb.Create(wd);
            }
            // When no PVI falls inside the range, a single span from start to end is drawn, but
            // only if some curve PVI lies before or after the range. Otherwise nothing beyond the
            // frame is drawn.
            if (_drawCount == 0)
            {
                if (_mflag > 0 || _asflag > 0)
                {
                    new AeccCustomDraw.Logic.CGPObjectHKEx
                    {
                        LayerName = dbLayer,
                        IneColor = (ushort)varColorIndex,
                        DrawType = 0,
                        CircleType = 0,
                        Radius = dbblank / 2,
                        Position = new Autodesk.AutoCAD.Geometry.Point3d((double)(var_dbsta - dbFirstSta) + varNewBandOrigin.X, dbblank / 2 + varNewBandOrigin.Y, 0.0),
                        TextHeight = acrxEntryPoint.bandtxtheight
                    }.Create(wd);

                    new AeccCustomDraw.Logic.CGPObjectHKEx
                    {
                        LayerName = dbLayer,
                        IneColor = (ushort)varColorIndex,
                        DrawType = 0,
                        CircleType = 2,
                        Radius = dbblank / 2,
                        Position = new Autodesk.AutoCAD.Geometry.Point3d((double)(var_dbEnd - dbFirstSta) + varNewBandOrigin.X, dbblank / 2 + varNewBandOrigin.Y, 0.0),
                        TextHeight = acrxEntryPoint.bandtxtheight
                    }.Create(wd);

                    AeccCustomDraw.Logic.CGPObjectHKEx varSymb = new AeccCustomDraw.Logic.CGPObjectHKEx()
                    {
                        LayerName = dbLayer,
                        IneColor = (ushort)varColorIndex,
                        DrawType = 1
                    };
                    varSymb.ShowString[0] = String.Empty;
                    varSymb.ShowString[1] = String.Empty;

                    varSymb.Radius = dbblank / 2;
                    // With PVIs on both sides, the label uses the grade-out of the last PVI before
                    // the start and the full distance between the two bracketing PVIs, not the
                    // clipped span.
                    if (_mflag > 0 && _asflag > 0)
                    {
                        varSymb.ShowString[0] = String.Format("I={0:P3}", _aselev);
                        varSymb.ShowString[1] = String.Format("L={0:F3}M", _msta - _aElev);
                    }
                    else if (_mflag > 0)
                    {
                        // Only a PVI after the range: the grade entering it, and the length from
                        // the clamped start to that PVI.
                        varSymb.ShowString[0] = String.Format("I={0:P3}", _mtempgrade1);
                        varSymb.ShowString[1] = String.Format("L={0:F3}M", _msta - var_dbsta);
                    }
                    else if (_asflag > 0)
                    {
                        // Only PVIs before the range: the last one's grade-out, and the length
                        // from it to the clamped end.
                        varSymb.ShowString[0] = String.Format("I={0:P3}", _aselev);
                        varSymb.ShowString[1] = String.Format("L={0:F3}M", var_dbEnd - _aElev);
                    }

                    // The symbol itself always spans exactly the clamped range, whichever label
                    // was chosen.
                    varSymb.Position = new Autodesk.AutoCAD.Geometry.Point3d((double)(var_dbsta - dbFirstSta) + varNewBandOrigin.X, dbblank / 2 + varNewBandOrigin.Y, 0.0);
                    varSymb.TextHeight = acrxEntryPoint.bandtxtheight;
                    varSymb.Position1 = new Autodesk.AutoCAD.Geometry.Point3d((double)(var_dbEnd - dbFirstSta) + varNewBandOrigin.X, dbblank / 2 + varNewBandOrigin.Y, 0.0);
                    varSymb.Create(wd);

                }
            }
        }
    }

}
