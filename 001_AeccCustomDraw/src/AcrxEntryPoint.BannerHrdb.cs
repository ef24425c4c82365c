/*
 * Draws temporary annotation for Civil 3D profile views during an AutoCAD DrawableOverrule
 * world-draw pass. It marks vertical-curve points of finished-ground profiles with vertical lines
 * and rotated station and radius labels, and it draws frame boxes and title text for profile view
 * bands. Lines and MText are built as temporary objects, drawn through WorldDraw.Geometry and then
 * disposed; CMText labels receive the WorldDraw to create themselves. DrawObiFrame gets band
 * styles from getBandCommonStyle and the title box rectangle from GetTitleBox, while getBandStyle
 * and GetBandFormat take colour, text height and a numeric format string from a named band style.
 * The methods share class fields: offsetval widens the frame and shifts the title box and is
 * zeroed by GetTitleBox in 2009 mode, bandstype decides whether a second profile is read, and
 * getBandStyle writes bandtxtjiku.
 */
using System;
using System.Runtime.CompilerServices;

using Autodesk.AECC.Interop.UiLand;
using Autodesk.AECC.Interop.Land;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Runtime;
using AeccCustomDraw.Logic;
using Autodesk.AutoCAD.Internal;

namespace AeccCustomDraw
{
    public partial class AcrxEntryPoint : DrawableOverrule
    {
        /// <summary>
        /// Draws marks for every vertical curve of each finished-ground profile whose override in
        /// this view is set to draw. X is the station minus the view's converted start station plus
        /// the origin X. Y is (elevation minus ElevationMin) times vecscale plus the origin Y. For
        /// example, with start 100, origin X 500, ElevationMin 10 and vecscale 10, a point at
        /// station 150 and elevation 12 lands at X 550 and origin Y plus 20. Apa is passed by ref
        /// but is only read, because a local copy holds the working origin.
        /// </summary>
        private void drawbanner(IAeccProfileView profileView, double vecscale, ref Autodesk.AutoCAD.Geometry.Point3d Apa, bool Is2009, WorldDraw wd)
        {
            IAeccProfileView profileView2 = profileView;
            double num3;
            double num4;
            double num5;
            double num6;
            Point3d Apa2 = Apa;
            IAeccAlignment parent = profileView2.Parent;
            IAeccStationEquations stationEquations = parent.StationEquations;
            num6 = profileView2.ElevationMin;
            num3 = profileView2.StationStart;
            num4 = profileView2.StationEnd;
            // The start is converted with getBackSta1 and the end with getBackSta through the
            // alignment's station equations. num5 and numEnd keep these converted values so the
            // range can be reset for each profile further down.
            num3 = getBackSta1(num3, ref stationEquations);
            num4 = getBackSta(num4, ref stationEquations);
            num5 = num3;
            double numEnd = num4;
            // In 2009 mode the origin X comes from the view's own placement of the converted start
            // station at elevation 0, while Y and Z still come from Apa.
            if (Is2009)
            {
                object obj;
                double x;
                double y;
                profileView.FindXYAtStationAndElevation(num3, 0, out x, out y, out obj);
                Apa2 = new Point3d(x, Apa.Y, Apa.Z);
            }
            IAeccProfiles profiles = parent.Profiles;
            int visible = 0;
            int count = profiles.Count;
            // Nothing is drawn unless at least one finished-ground profile of the alignment is
            // visible; the first visible one ends this search.
            for (int i = 0; i < count; i++)
            {

                AeccProfile aeccProfile = profiles.Item(i);
                AeccProfileType type = aeccProfile.Type;
                bool visible2 = aeccProfile.Visible;
                if (type == AeccProfileType.aeccFinishedGround && visible2)
                {
                    visible = 1;
                    break;
                }
            }
            if (visible == 0)
            {
                return;
            }

            int num9 = 0;
            double startingStation = num3;
            double endingStation = num4;
            IAeccProfileOverrides overrides = profileView2.Overrides;
            int count2 = 0;
            count2 = overrides.Count;
            // The loop bound is the alignment's profile count taken above. For each
            // finished-ground profile, the view's overrides are searched again from the beginning.
            for (int j = 0; j < count; j++)
            {
                IAeccProfile aeccProfile2 = profiles.Item(j);
                if (aeccProfile2.Type == AeccProfileType.aeccFinishedGround)
                {
                    IAeccProfileOverride aeccProfileOverride = null;
                    bool flag = false;
                    num9 = 0;
                    // Linear search for the override that refers to this profile, where the first
                    // match decides. A profile with no matching override, or with Draw off, is
                    // skipped. In 2009 mode the override must also pass IsCustomDraw_LabelSet.
                    while (num9 < count2)
                    {
                        aeccProfileOverride = overrides.Item(num9);
                        if (aeccProfileOverride.Profile == aeccProfile2)
                        {
                            if (aeccProfileOverride.Draw && (!Is2009 || IsCustomDraw_LabelSet(aeccProfileOverride)))
                            {
                                flag = true;
                            }
                            break;
                        }
                        num9++;
                    }
                    if (!flag)
                    {
                        continue;
                    }

                    int color = 256;
                    string text = string.Empty;
                    string text2 = string.Empty;
                    // Every line and label for this profile takes its layer and colour from the
                    // profile style's line extension display style.
                    AeccDisplayStyle lineExtensionDisplayStyle2d = aeccProfile2.Style.LineExtensionDisplayStyle2d;
                    text = lineExtensionDisplayStyle2d.Layer;
                    color = lineExtensionDisplayStyle2d.Color;
                    IAeccProfilePVIs pVIs = aeccProfile2.PVIs;
                    int count4 = pVIs.Count;
                    // Restore the view's converted range before this profile narrows it in the
                    // curve loop below.
                    num3 = num5;
                    num4 = numEnd;
                    startingStation = aeccProfile2.StartingStation;
                    endingStation = aeccProfile2.EndingStation;
                    int num10 = -1;
                    for (int k = 0; k < count4; k++)
                    {
                        IAeccProfilePVI aeccProfilePVI = pVIs.Item(k);
                        // Only PVIs that are curves get marked; plain grade breaks are skipped.
                        if (!(aeccProfilePVI is IAeccProfilePVICurve))
                        {
                            continue;
                        }

                        IAeccProfilePVICurve aeccProfilePVICurve = (IAeccProfilePVICurve)aeccProfilePVI;
                        if (aeccProfilePVICurve == null)
                        {
                            continue;
                        }

                        AeccProfilePVICurveType entityType = aeccProfilePVICurve.EntityType;
                        double num14;
                        double num15;
                        double num16;
                        double num17;
                        double num18 = 0;
                        // Each supported curve type supplies its begin and end station and
                        // elevation. num18 is the Radius for parabolic and circular curves and
                        // VerticalLength1 for asymmetric ones, and it is printed as the R value at
                        // the PVI. Any other curve type is skipped.
                        if (entityType != AeccProfilePVICurveType.aeccParabola)
                        {
                            if (entityType != AeccProfilePVICurveType.aeccProfileArc)
                            {
                                if (entityType != AeccProfilePVICurveType.aeccAsymmetric)
                                {
                                    continue;
                                }
                                IAeccProfilePVICurveAsymmetric aeccProfilePVICurveAsymmetric = (IAeccProfilePVICurveAsymmetric)aeccProfilePVICurve;
                                num15 = aeccProfilePVICurveAsymmetric.BeginStation;
                                num14 = aeccProfilePVICurveAsymmetric.EndStation;
                                num16 = aeccProfilePVICurveAsymmetric.BeginElevation;
                                num17 = aeccProfilePVICurveAsymmetric.EndElevation;
                                num18 = aeccProfilePVICurveAsymmetric.VerticalLength1;
                            }
                            else
                            {
                                IAeccProfilePVICurveCircular aeccProfilePVICurveCircular = (IAeccProfilePVICurveCircular)aeccProfilePVICurve;
                                num15 = aeccProfilePVICurveCircular.BeginStation;
                                num14 = aeccProfilePVICurveCircular.EndStation;
                                num16 = aeccProfilePVICurveCircular.BeginElevation;
                                num17 = aeccProfilePVICurveCircular.EndElevation;
                                num18 = aeccProfilePVICurveCircular.Radius;
                            }
                        }
                        else
                        {

                            IAeccProfilePVICurveParabolic aeccProfilePVICurveParabolic = (IAeccProfilePVICurveParabolic)aeccProfilePVICurve;
                            num15 = aeccProfilePVICurveParabolic.BeginStation;
                            num14 = aeccProfilePVICurveParabolic.EndStation;
                            num16 = aeccProfilePVICurveParabolic.BeginElevation;
                            num17 = aeccProfilePVICurveParabolic.EndElevation;
                            num18 = aeccProfilePVICurveParabolic.Radius;
                        }
                        // The range is narrowed to the current profile's extent here. It is reset
                        // to the view's range for each profile, so earlier profiles do not narrow
                        // it.
                        if (num3 < startingStation)
                        {
                            num3 = startingStation;
                        }
                        if (num4 > endingStation)
                        {
                            num4 = endingStation;
                        }

                        num10++;
                        double station = aeccProfilePVI.Station;
                        double elevation = aeccProfilePVI.Elevation;
                        double lineBottom;
                        // Marker lines always run down to a fixed depth below the origin Y,
                        // regardless of the curve elevation: 20 units through processscale in 2009
                        // mode and 30 otherwise.
                        if (Is2009)
                        {
                            lineBottom = -processscale(20);
                        }
                        else
                        {
                            lineBottom = -processscale(30);
                        }
                        // Begin-of-curve mark. This test is half-open, so a curve that begins
                        // exactly at the range end is not marked, while the end and PVI marks
                        // below include the range end.
                        if (num15 >= num3 && num15 < num4)
                        {
                            Point3d point3d = new Point3d(num15 - num5 + Apa2.X, (num16 - num6) * vecscale + Apa2.Y, 0);
                            Point3d point3d2 = new Point3d(point3d.X, lineBottom + Apa2.Y, 0);
                            Line line = new Line(point3d, point3d2);
                            line.ColorIndex = color;
                            line.Layer = text;
                            wd.Geometry.Draw(line);
                            line.Dispose();
                            // The label is rotated 90 degrees. It shows "P=" followed by the
                            // station converted back with getAheadSta and formatted by
                            // sokudenview.
                            CMText cMText = new CMText
                            {
                                Color = (ushort)color,
                                LayerName = text,
                                Align = 7,
                                Angle = 90,
                                TextString = string.Format("P={0}", sokudenview(getAheadSta(num15, ref stationEquations))),
                                TextHeight = processscale(2.5)
                            };
                            // The label sits one scaled unit left of the marker line, at a fixed
                            // scaled height above the origin Y rather than at the curve point.
                            Point3d point3d3 = new Point3d(point3d.X - processscale(1.0), processscale(5.0) + Apa2.Y, point3d.Z);
                            cMText.Location = point3d3;
                            
                            cMText.Create(wd);
                        }
                        // End-of-curve mark, drawn the same way as the begin mark but with an
                        // inclusive upper bound.
                        if (num14 >= num3 && num14 <= num4)
                        {
                            Point3d point3d = new Point3d(num14 - num5 + Apa2.X, (num17 - num6) * vecscale + Apa2.Y, Apa2.Z);
                            Point3d point3d2 = new Point3d(point3d.X, lineBottom + Apa2.Y, point3d.Z);
                            Line line = new Line(point3d, point3d2);
                            line.ColorIndex = color;
                            line.Layer = text;
                            wd.Geometry.Draw(line);
                            line.Dispose();
                            CMText cMText = new CMText
                            {
                                Color = (ushort)color,
                                LayerName = text,
                                Align = 7,
                                Angle = 90,
                                TextString = string.Format("P={0}", sokudenview(getAheadSta(num14, ref stationEquations))),
                                TextHeight = processscale(2.5)
                            };
                            Point3d point3d3 = new Point3d(point3d.X - processscale(1.0), processscale(5.0) + Apa2.Y, point3d.Z);
                            cMText.Location = point3d3;

                            cMText.Create(wd);
                        }
                        // PVI mark. In addition to the P= station label on the left, an R= label
                        // showing num18 to three decimals goes on the right with a different
                        // alignment code.
                        if (station >= num3 && station <= num4)
                        {
                            Point3d point3d = new Point3d(station - num5 + Apa2.X, (elevation - num6) * vecscale + Apa2.Y, Apa2.Z);
                            Point3d point3d2 = new Point3d(point3d.X, lineBottom + Apa2.Y, point3d.Z);
                            Line line = new Line(point3d, point3d2);
                            line.ColorIndex = color;
                            line.Layer = text;
                            wd.Geometry.Draw(line);
                            line.Dispose();
                            CMText cMText = new CMText
                            {
                                Color = (ushort)color,
                                LayerName = text,
                                Align = 7,
                                Angle = 90,
                                TextString = string.Format("P={0}", sokudenview(getAheadSta(station, ref stationEquations))),
                                TextHeight = processscale(2.5)
                            };
                            Point3d point3d3 = new Point3d(point3d.X - processscale(1.0), processscale(5.0) + Apa2.Y, point3d.Z);
                            cMText.Location = point3d3;

                            cMText.Create(wd);
                            CMText cMText2 = new CMText
                            {
                                Color = (ushort)color,
                                LayerName = text,
                                Align = 1,
                                Angle = 90,
                                TextString = string.Format("R={0:0.000}", num18),
                                TextHeight = processscale(2.5)
                            };
                            // Mirrors the P label offset, one scaled unit right of the line
                            // instead of left.
                            Point3d point3d4 = new Point3d(point3d.X + processscale(1.0), processscale(5.0) + Apa2.Y, point3d.Z);
                            cMText2.Location = point3d4;

                            cMText2.Create(wd);
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Fills the ref arguments with the band's border, title box and title text display styles,
        /// its title style, its profiles and its title text. An index outside the band set returns
        /// at once with every ref untouched, so the callers' null initial values remain.
        /// </summary>
        private void getBandCommonStyle(IAeccProfileView profileView, int nBandIndex, ref IAeccDisplayStyle pBorderDisplayStyle, ref IAeccDisplayStyle pTitleBoxDisplayStyle, ref IAeccDisplayStyle pTitleBoxTextDisplayStyle, ref IAeccBandTitleStyle pBandTitleStyle, ref string titletxt, ref IAeccProfile pProfile1, ref IAeccProfile pProfile2)
        {
            IAeccProfileViewBandSet bandSet = profileView.BandSet;
            int count = 0;
            count = bandSet.Count;
            if (nBandIndex >= count || nBandIndex < 0)
            {
                return;
            }

            // The style references come from the band item's BandStyle and are assigned before
            // Profile1 is read, so they are set even when that read fails.
            IAeccProfileViewBandSetItem aeccProfileViewBandSetItem = bandSet.Item(nBandIndex);
            IAeccBandStyle bandStyle = aeccProfileViewBandSetItem.BandStyle;
            pBorderDisplayStyle = bandStyle.BorderDisplayStyle2d;
            pTitleBoxDisplayStyle = bandStyle.TitleBoxDisplayStyle2d;
            pTitleBoxTextDisplayStyle = bandStyle.TitleBoxTextDisplayStyle2d;
            pBandTitleStyle = bandStyle.TitleStyle;
            // If reading Profile1 throws, the method returns before reading Profile2 and the title
            // text, so titletxt keeps the caller's value.
            try
            {
                pProfile1 = aeccProfileViewBandSetItem.Profile1;

            }
            catch (System.Exception)
            {

                return;
            }
            // bandstype is a class field, not a value read from this band. Profile2 is read for
            // every band style type except vertical geometry.
            if (bandstype != AeccBandStyleType.aeccVerticalGeometryBandStyle)
            {
                pProfile2 = aeccProfileViewBandSetItem.Profile2;
            }
            string text = string.Empty;
            text = pBandTitleStyle.Text;
            titletxt = text;
        }
        /// <summary>
        /// Computes the title box rectangle to the left of the band origin xPt and returns its
        /// centre. The box runs from OffsetFromBand to OffsetFromBand plus TextBoxWidth left of
        /// xPt.X, is shifted further left by offsetval, and is as tall as the band. With offset 5,
        /// width 20, xPt.X 100, offsetval 0 and processunits taken as identity, pt1.X is 75, pt2.X
        /// is 95 and the centre X is 85. The corners go pt1 bottom-left, pt2 bottom-right, pt3
        /// top-right, pt4 top-left.
        /// </summary>
        private Point3d GetTitleBox(IAeccProfileView pProfileView, int nBandIndex, ref Autodesk.AutoCAD.Geometry.Point3d xPt, bool Is2009, ref Point3d pt1, ref Point3d pt2, ref Point3d pt3, ref Point3d pt4, WorldDraw wd)
        {
            string titletxt = string.Empty;
            IAeccDisplayStyle pBorderDisplayStyle = null;
            IAeccDisplayStyle pTitleBoxDisplayStyle = null;
            IAeccDisplayStyle pTitleBoxTextDisplayStyle = null;
            IAeccBandTitleStyle pBandTitleStyle = null;
            IAeccProfile pProfile = null;
            IAeccProfile pProfile2 = null;
            getBandCommonStyle(pProfileView, nBandIndex, ref pBorderDisplayStyle, ref pTitleBoxDisplayStyle, ref pTitleBoxTextDisplayStyle, ref pBandTitleStyle, ref titletxt, ref pProfile, ref pProfile2);
            AeccProfileViewBandSetItem aeccProfileViewBandSetItem = pProfileView.BandSet.Item(nBandIndex);
            double d = 0;
            // The band height and both title style measures pass through processunits before they
            // are used. nBandIndex must be valid, because BandSet.Item is called directly here and
            // pBandTitleStyle stays null for a bad index.
            d = aeccProfileViewBandSetItem.BandStyle.Height;
            double num = processunits(d);
            double d2 = 0.0;
            double d3 = 0.0;
            d2 = pBandTitleStyle.OffsetFromBand;
            d3 = pBandTitleStyle.TextBoxWidth;
            // In 2009 mode the shared offsetval field is set to zero for good, not just for this
            // call, so later frame drawing also uses zero.
            if (Is2009)
            {
                offsetval = 0.0;
            }
            pt1 = new Point3d(
                (-1.0 * processunits((d2 + d3)) + xPt.X - offsetval),
                (0.0 + xPt.Y),
                0);
            pt2 = new Point3d(
                (-1.0 * processunits((d2)) + xPt.X - offsetval),
                (0.0 + xPt.Y),
                0);
            pt3 = new Point3d(
                (-1.0 * processunits((d2)) + xPt.X - offsetval),
                num + xPt.Y,
                0);
            pt4 = new Point3d(
                                (-1.0 * processunits((d2 + d3)) + xPt.X - offsetval),
                                num + xPt.Y,
                                0);
            return new Point3d((pt1.X + pt2.X) / 2.0, num / 2.0 + xPt.Y, 0);
        }
        /// <summary>
        /// Draws one profile view band. DrawItem is a bit mask: 1 draws the band border, 2 the
        /// title box outline and 4 the centred title text, and the default 7 draws all three. The
        /// title box centre is returned whatever bits are set. Every element uses the layer of the
        /// title box text display style, each with its own part's colour.
        /// </summary>
        private Point3d DrawObiFrame(IAeccProfileView pProfileView, int nBandIndex, ref Autodesk.AutoCAD.Geometry.Point3d xPt, WorldDraw wd, int DrawItem = 7)
        {
            string titletxt = string.Empty;
            double num, num2;
            double num3;
            IAeccStationEquations stationEquations = pProfileView.Parent.StationEquations;
            num = pProfileView.StationStart;
            num2 = pProfileView.StationEnd;
            // The band length is the converted end station minus the converted start station,
            // computed with the extra false argument before num and num2 are converted again with
            // the default form.
            num3 = getBackSta(num2, ref stationEquations, false) - getBackSta1(num, ref stationEquations, false);
            num = getBackSta1(num, ref stationEquations);
            num2 = getBackSta(num2, ref stationEquations);
            IAeccDisplayStyle pBorderDisplayStyle = null;
            IAeccDisplayStyle pTitleBoxDisplayStyle = null;
            IAeccDisplayStyle pTitleBoxTextDisplayStyle = null;
            IAeccBandTitleStyle pBandTitleStyle = null;
            IAeccProfile pProfile = null;
            IAeccProfile pProfile2 = null;
            getBandCommonStyle(pProfileView, nBandIndex, ref pBorderDisplayStyle, ref pTitleBoxDisplayStyle, ref pTitleBoxTextDisplayStyle, ref pBandTitleStyle, ref titletxt, ref pProfile, ref pProfile2);
            AeccProfileViewBandSetItem aeccProfileViewBandSetItem = pProfileView.BandSet.Item(nBandIndex);
            double d = 0;
            d = aeccProfileViewBandSetItem.BandStyle.Height;
            double num4 = processunits(d);
            string text = string.Empty;
            // This single layer applies to the border, the title box and the title text alike.
            text = pTitleBoxTextDisplayStyle.Layer;
            if ((DrawItem & 1) != 0)
            {

                int color = 256;
                color = pBorderDisplayStyle.Color;
                // The border extends offsetval past both ends of the station range. With offsetval
                // 2, length 300 and xPt.X 0 it spans X from -2 to 302, and it rises from xPt.Y by
                // the band height.
                Point3d point3d = new Point3d(offsetval * (-1.0) + xPt.X, 0 + xPt.Y, 0);
                Point3d point3d2 = new Point3d(offsetval + num3 + xPt.X, 0 + xPt.Y, 0);
                Point3d point3d3 = new Point3d(offsetval + num3 + xPt.X, 0 + num4 + xPt.Y, 0);
                Point3d point3d4 = new Point3d(offsetval * (-1.0) + xPt.X, 0 + num4 + xPt.Y, 0);
                Line line = new Line(point3d, point3d2);
                Line line2 = new Line(point3d2, point3d3);
                Line line3 = new Line(point3d3, point3d4);
                Line line4 = new Line(point3d4, point3d);
                line.Layer = text;
                line2.Layer = text;
                line3.Layer = text;
                line4.Layer = text;
                line.ColorIndex = color;
                line2.ColorIndex = color;
                line3.ColorIndex = color;
                line4.ColorIndex = color;
                wd.Geometry.Draw(line);
                wd.Geometry.Draw(line2);
                wd.Geometry.Draw(line3);
                wd.Geometry.Draw(line4);
                line.Dispose();
                line2.Dispose();
                line3.Dispose();
                line4.Dispose();
            }
            Point3d pt = default(Point3d);
            Point3d pt2 = default(Point3d);
            Point3d pt3 = default(Point3d);
            Point3d pt4 = default(Point3d);
            // Is2009 is passed as false, so this call never clears offsetval.
            Point3d tbcenter = GetTitleBox(pProfileView, nBandIndex, ref xPt, false, ref pt, ref pt2, ref pt3, ref pt4, wd);
            if ((DrawItem & 2) != 0)
            {
                int color2 = 256;
                color2 = pTitleBoxDisplayStyle.Color;
                Line line5 = new Line(pt, pt2);
                Line line6 = new Line(pt2, pt3);
                Line line7 = new Line(pt3, pt4);
                Line line8 = new Line(pt4, pt);
                line5.Layer = text;
                line6.Layer = text;
                line7.Layer = text;
                line8.Layer = text;
                line5.ColorIndex = color2;
                line6.ColorIndex = color2;
                line7.ColorIndex = color2;
                line8.ColorIndex = color2;
                wd.Geometry.Draw(line5);
                wd.Geometry.Draw(line6);
                wd.Geometry.Draw(line7);
                wd.Geometry.Draw(line8);
                line5.Dispose();
                line6.Dispose();
                line7.Dispose();
                line8.Dispose();
            }
            if ((DrawItem & 4) != 0)
            {
                int color3 = 256;
                color3 = pTitleBoxTextDisplayStyle.Color;
                // The title text is centred on the title box through MiddleCenter attachment; its
                // height is the title style's TextHeight after processunits.
                MText mText = new MText();
                mText.Layer = text;
                mText.Contents = titletxt;
                mText.Location = tbcenter;
                mText.ColorIndex = color3;
                double d2 = 0;
                d2 = pBandTitleStyle.TextHeight;
                mText.TextHeight = processunits(d2);
                mText.Attachment = AttachmentPoint.MiddleCenter;
                wd.Geometry.Draw(mText);
                mText.Dispose();
            }
            return tbcenter;
        }
        /// <summary>
        /// Finds the band style named bandstylename in the collection selected by bandtype, then
        /// passes the first text component of one of its label styles to GetBandFormat for colour,
        /// text height and number format. bandtype is upper-cased before comparing, but
        /// bandstylename is compared as given against the upper-cased style name, so only an
        /// upper-case name can match. The first match ends each search. An unknown type, an
        /// unmatched name or an empty component list sends null to GetBandFormat.
        /// </summary>
        private void getBandStyle(IAeccProfileView profileView, string bandtype, string bandstylename, ref int pColor, ref double bandtxtheight, ref string dbstrForm)
        {
            IAeccLabelStyleTextComponent pTxtComponent = null;
            // Band styles are looked up in the active document's style collections, not through
            // the profile view.
            IAeccProfileViewBandStyles profileViewBandStyles = ((IAeccDocument)aeccApp.ActiveDocument).ProfileViewBandStyles;

            if (bandtype.ToUpper().CompareTo("PROFILEDATA") == 0)
            {
                IAeccBandProfileDataStyles profileDataBandStyles = profileViewBandStyles.ProfileDataBandStyles;
                if (profileDataBandStyles != null)
                {
                    int count = 0;
                    int num = 0;
                    count = profileDataBandStyles.Count;
                    num = 0;
                    while (num < count)
                    {
                        IAeccBandProfileDataStyle aeccBandProfileDataStyle = profileDataBandStyles[num];
                        string text = string.Empty;
                        // Profile data bands use the major increment label style. The class field
                        // bandtxtjiku receives that style's small top tick size after
                        // processunits.
                        if (aeccBandProfileDataStyle.Name.ToUpper().CompareTo(bandstylename) == 0)
                        {
                            AeccBandLabelStyle majorIncrementLabelStyle = aeccBandProfileDataStyle.MajorIncrementLabelStyle;
                            IAeccLabelStyleTextComponents textComponents = majorIncrementLabelStyle.TextComponents;
                            if (textComponents.Count > 0)
                            {
                                pTxtComponent = textComponents[0];
                            }

                            IAeccBandTickStyle tickStyle = majorIncrementLabelStyle.TickStyle;
                            bandtxtjiku = tickStyle.SmallTicksAtTopSize;
                            bandtxtjiku = processunits(bandtxtjiku);
                            break;
                        }
                        num++;
                    }
                }
            }
            else if (bandtype.ToUpper().CompareTo("VERTICALGEOMETRY") == 0)
            {
                IAeccBandVerticalGeometryStyles verticalGeometryBandStyles = profileViewBandStyles.VerticalGeometryBandStyles;
                if (verticalGeometryBandStyles != null)
                {
                    int count2 = 0;
                    int num2 = 0;
                    count2 = verticalGeometryBandStyles.Count;
                    num2 = 0;
                    while (num2 < count2)
                    {
                        IAeccBandVerticalGeometryStyle aeccBandVerticalGeometryStyle = verticalGeometryBandStyles[num2];
                        string text2 = string.Empty;
                        // Vertical geometry bands use the uphill tangent label style in the same
                        // way, including the write to bandtxtjiku.
                        if (aeccBandVerticalGeometryStyle.Name.ToUpper().CompareTo(bandstylename) == 0)
                        {
                            AeccBandLabelStyle uphillTangentLabelStyle = aeccBandVerticalGeometryStyle.UphillTangentLabelStyle;
                            IAeccLabelStyleTextComponents textComponents2 = uphillTangentLabelStyle.TextComponents;
                            if (textComponents2.Count > 0)
                            {
                                pTxtComponent = textComponents2[0];
                            }

                            IAeccBandTickStyle tickStyle2 = uphillTangentLabelStyle.TickStyle;
                            bandtxtjiku = tickStyle2.SmallTicksAtTopSize;
                            bandtxtjiku = processunits(bandtxtjiku);
                            break;
                        }
                        num2++;
                    }
                }
            }
            else if (bandtype.ToUpper().CompareTo("HORIZONTALGEOMETRY") == 0)
            {
                IAeccBandHorizontalGeometryStyles horizontalGeometryBandStyles = profileViewBandStyles.HorizontalGeometryBandStyles;
                if (horizontalGeometryBandStyles != null)
                {
                    int count3 = 0;
                    int num3 = 0;
                    count3 = horizontalGeometryBandStyles.Count;
                    string.Format("{0}", count3);
                    num3 = 0;
                    while (num3 < count3)
                    {
                        IAeccBandHorizontalGeometryStyle aeccBandHorizontalGeometryStyle = horizontalGeometryBandStyles[num3];
                        string text3 = string.Empty;
                        // Horizontal geometry bands use the tangent label style.
                        if (aeccBandHorizontalGeometryStyle.Name.ToUpper().CompareTo(bandstylename) == 0)
                        {
                            AeccBandLabelStyle tangentLabelStyle = aeccBandHorizontalGeometryStyle.TangentLabelStyle;
                            IAeccLabelStyleTextComponents textComponents3 = tangentLabelStyle.TextComponents;
                            if (textComponents3.Count > 0)
                            {
                                pTxtComponent = textComponents3[0];
                            }

                            IAeccBandTickStyle tickStyle3 = tangentLabelStyle.TickStyle;
                            bandtxtjiku = tickStyle3.SmallTicksAtTopSize;
                            bandtxtjiku = processunits(bandtxtjiku);
                            break;
                        }
                        num3++;
                    }
                }
            }
            else if (bandtype.ToUpper().CompareTo("SUPERELEVATION") == 0)
            {
                IAeccBandSuperElevationStyles superElevationBandStyles = profileViewBandStyles.SuperElevationBandStyles;
                if (superElevationBandStyles != null)
                {
                    int count4 = 0;
                    int num4 = 0;
                    count4 = superElevationBandStyles.Count;
                    string.Format("{0}", count4);
                    num4 = 0;
                    while (num4 < count4)
                    {
                        IAeccBandSuperElevationStyle aeccBandSuperElevationStyle = superElevationBandStyles[num4];
                        string text4 = string.Empty;
                        // Superelevation bands use the normal crown location label style.
                        if (aeccBandSuperElevationStyle.Name.ToUpper().CompareTo(bandstylename) == 0)
                        {
                            AeccBandLabelStyle normalCrownLocationLabelStyle = aeccBandSuperElevationStyle.NormalCrownLocationLabelStyle;
                            IAeccLabelStyleTextComponents textComponents4 = normalCrownLocationLabelStyle.TextComponents;
                            if (textComponents4.Count > 0)
                            {
                                pTxtComponent = textComponents4[0];
                            }

                            IAeccBandTickStyle tickStyle4 = normalCrownLocationLabelStyle.TickStyle;
                            bandtxtjiku = tickStyle4.SmallTicksAtTopSize;
                            bandtxtjiku = processunits(bandtxtjiku);
                            break;
                        }
                        num4++;
                    }
                }
            }
            GetBandFormat(pTxtComponent, ref pColor, ref bandtxtheight, ref dbstrForm);
        }
        /// <summary>
        /// pColor is set to 256, the AutoCAD ByLayer colour index, and keeps that value when
        /// pTxtComponent is null. In that case bandtxtheight and dbstrForm are left unchanged.
        /// </summary>
        private void GetBandFormat(IAeccLabelStyleTextComponent pTxtComponent, ref int pColor, ref double bandtxtheight, ref string dbstrForm)
        {
            pColor = 256;
            if (pTxtComponent != null)
            {
                IAeccPropertyDouble height = pTxtComponent.Height;
                AeccPropertyString contents = pTxtComponent.Contents;
                IAeccPropertyColor color = pTxtComponent.Color;

                int num = 0;
                double num2 = 0; ;
                string text = string.Empty;
                text = contents.Value;
                num2 = height.Value;
                num = color.Value;
                pColor = num;
                bandtxtheight = processunits(num2);
                string value = text;
                int num3 = -1;
                int num4 = 3;
                // The precision is the single character right after the first "|P" in the
                // component's contents, and it defaults to 3. Only one digit is read. A non-digit
                // there makes int.Parse throw, and a "|P" at the very end makes Substring throw.
                num3 = value.IndexOf("|P");
                if (num3 != -1)
                {

                    num4 = int.Parse(value.Substring(num3 + 2, 1));
                }

                // Builds a composite format string with that many zeros after the decimal point:
                // precision 2 gives "{0:0.00}" and the default gives "{0:0.000}".
                string text2 = "{0:0.";
                for (int i = 0; i < num4; i++)
                {

                    text2 += "0";
                }
                text2 += "}";
                dbstrForm = text2;
            }
        }
    }
}
