/*
 * Builds a horizontal figure from Position to a point Length to its right. It has an end marker at
 * each end, a five-segment path with a slanted zigzag as wide as the measured text, and up to four
 * MText labels. Each marker is a full circle, or a circle cut down to arcs and chords. Both Create
 * overloads run the same geometry from the public fields: the Transaction one appends each entity
 * to BlockTableRecord and registers it with the transaction, and the WorldDraw one passes each to
 * wd.Geometry.Draw. The layout depends on IsDrawCircle, the room left on the span after the text
 * width, and IsLeft/IsRight, which Create rewrites in place.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Geometry;
using AeccCustomDraw.Common;

namespace AeccCustomDraw.Logic
{
    /// <summary>
    /// Holds every input as a public field, with no validation. Create reads ShowString[0] through
    /// ShowString[3], so a replacement array needs at least four entries. TextHeight and
    /// StyleSizeStandard set the text-sized spacing that every layout builds on.
    /// </summary>
    public class CGPObjectX
    {
        private const string StyleNameStandard = "STANDARD";
        /// <summary>
        /// Passed as the first argument to CADCommon.FromAcDbTextStyleAndExtents in both overloads.
        /// The width and height of the returned extents become num5 and num6, which size the zigzag
        /// and offset the labels.
        /// </summary>
        private const string StyleSizeStandard = "1000.000";
        /// <summary>
        /// Angle in radians behind both the zigzag and the labels. num is half the text width times
        /// its tangent, so the zigzag diagonal climbs at this angle. Lift-up labels in most layouts
        /// are rotated by the same value, so they run along that diagonal.
        /// </summary>
        private const double HudieJdRad = 0.2617993877991494;
        /// <summary>
        /// Rotation given to labels instead of HudieJdRad whenever IsLiftUp is false, in every
        /// layout that rotates them.
        /// </summary>
        private const double HudieJdRadReverse = 6.021385919380437;
        /// <summary>
        /// Rotation for lift-up labels only in the IsLeft/IsRight layout when Length1y exceeds
        /// Radius / 2. Every other layout uses HudieJdRad for lift-up labels.
        /// </summary>
        private const double HudieJdRadLoop = 37.69911184307752;

        /// <summary>
        /// Centre of the first end marker and origin of the figure. The path runs along Position.Y,
        /// and the X positions of the layout are measured from Position.X.
        /// </summary>
        public Point3d Position;
        /// <summary>
        /// Distance along X from Position to the far end centre. Create copies it into the local
        /// Length1y and never writes it back.
        /// </summary>
        public double Length;
        public double Length1;
        /// <summary>
        /// Every circle and arc is built with radius Radius / 2, so this field works as the end
        /// marker's diameter. The layout formulas step Radius / 2 in from each centre to keep the
        /// path off the markers.
        /// </summary>
        public double Radius;
        /// <summary>
        /// Height of every MText and second argument to the extents helper. Through num5 and num6
        /// it also scales the zigzag's width and rise and the label offsets.
        /// </summary>
        public double TextHeight;
        public bool IsCashOne;
        /// <summary>
        /// IsDrawFirst and IsDrawLast decide whether the marker and end label are created at
        /// Position (ShowString[2]) and at the far end (ShowString[3]). Every later use of those
        /// entities is guarded by the same flag, so a false value leaves them null and untouched.
        /// </summary>
        public bool IsDrawFirst;
        public bool IsDrawLast;
        /// <summary>
        /// Chooses the zigzag's direction. True drops to Position.Y - num before climbing to
        /// Position.Y + num, and false mirrors it. The label rotation switches between HudieJdRad
        /// and HudieJdRadReverse to match.
        /// </summary>
        public bool IsLiftUp;
        /// <summary>
        /// IsLeft and IsRight request the offset layout, which raises the zigzag on a leader in the
        /// middle of the span. Create keeps a request only while Radius / 2 + num5 + 2 exceeds
        /// Length1y, and otherwise writes false back into the field.
        /// </summary>
        public bool IsLeft;
        public bool IsRight;
        /// <summary>
        /// Sends the layout into the circle branch even when num3 is not negative. The markers then
        /// stay whole and the centred leads shrink instead, which can take them below zero.
        /// </summary>
        public bool IsDrawCircle;
        /// <summary>
        /// Integer factor read only when no room flag and no offset request is in force. In the
        /// centred circle layout it lengthens the two leads by Radius / 2 in total, and without
        /// IsDrawFirst it shifts their start left by lsym * Radius / 2. In that layout and in the
        /// arc layout it also moves the centred labels.
        /// </summary>
        public int lsym;
        /// <summary>
        /// Four label strings. [0] and [1] are the span labels, bottom-centred and top-centred
        /// respectively. [2] is drawn vertically at Position when IsDrawFirst is set, and [3] at
        /// the far centre when IsDrawLast is set.
        /// </summary>
        public string[] ShowString;
        /// <summary>
        /// Layer for every created entity. An empty string skips the assignment, so each entity
        /// keeps the layer it gets by default.
        /// </summary>
        public string LayerName;
        /// <summary>
        /// AutoCAD colour index applied to every entity. The default of 256 means ByLayer.
        /// </summary>
        public ushort IneColor;
        /// <summary>
        /// Target record for Create(Transaction). AppendEntity is called on it for every entity, so
        /// it must be open for write in the caller's transaction. The WorldDraw overload never
        /// reads it.
        /// </summary>
        public BlockTableRecord BlockTableRecord;

        /// <summary>
        /// Defaults give a centred, lift-up figure with both end markers, ByLayer colour and no
        /// explicit layer. Radius, Length and TextHeight start at zero and are set by the caller
        /// before Create.
        /// </summary>
        public CGPObjectX()
        {
            Radius = 0.0;
            lsym = 0;
            Length = 0;
            Length1 = 0;
            TextHeight = 0.0;
            IsDrawFirst = true;
            IsDrawLast = true;
            IsLiftUp = true;
            // Four empty strings instead of nulls, so every label gets defined Contents even when
            // a caller fills only some of them.
            ShowString = new string[4];
            ShowString[0] = string.Empty;
            ShowString[1] = string.Empty;
            ShowString[2] = string.Empty;
            ShowString[3] = string.Empty;
            IneColor = 256;
            IsCashOne = true;
            IsLeft = false;
            IsRight = false;
            IsDrawCircle = false;
            LayerName = string.Empty;
        }

        /// <summary>
        /// 创建
        /// </summary>
        public void Create(Transaction acTrans)
        {
            // Entities are collected in locals and appended near the end. Each AppendEntity is
            // followed by AddNewlyCreatedDBObject, so acTrans commits or rolls them back with its
            // other changes. In the flag layout, line5 is appended earlier, inside its branch.
            Circle circle = null;
            Circle circle1 = null;
            Line line = null;
            Line line1 = null;
            Line line2 = null;
            Line line3 = null;
            Line line4 = null;
            Line[] lineBs = new Line[5];
            MText mText = null;
            MText mText2 = null;
            MText mText3 = null;
            MText mText4 = null;
            Arc arc = null;
            Arc arc2 = null;
            Arc arc3 = null;
            Arc arc4 = null;

            double Length1y = Length;
            // Normal for both end circles, pointing along +Z so the markers lie parallel to the XY
            // plane.
            Vector3d vector3d = new Vector3d(0.0, 0.0, 1.0);
            double num = 0.0;
            // num2 starts as a fixed gap of one unit on each side of the text. The fit tests add
            // 2.0 * num2, and in the arc-and-chord layout it stays 1.0 as the length of both flat
            // lead segments.
            double num2 = 1.0;
            Extents2d extents2d = Common.CADCommon.FromAcDbTextStyleAndExtents(StyleSizeStandard, TextHeight);
            double num3 = 0.0;
            bool flag = false;

            // num5 is the extents width and becomes the horizontal run of the zigzag diagonal.
            // num6 is the height; one third of it offsets each label from the zigzag.
            double num5 = extents2d.MaxPoint.X - extents2d.MinPoint.X;
            double num6 = extents2d.MaxPoint.Y - extents2d.MinPoint.Y;
            // num3 is how far the text, both gaps and one marker diameter together overrun the
            // span. Example: num5 = 6, Radius = 4 and Length1y = 20 give 6 + 2 + 4 - 20 = -8, so
            // flag is set. Length1y = 10 gives 2, which the arc layout then trims from the
            // markers.
            num3 = num5 + 2.0 * num2 + Radius - Length1y;
            if (num3 < 0.0)
            {
                flag = true;
            }

            // Full circles when IsDrawCircle is set or the span leaves room for them (flag); the
            // offset layouts take that branch too. Otherwise the centred layout cuts both end
            // circles by the shortfall num3 into arc and chord pieces.
            int num7 = IsDrawCircle || flag ? 1 : 0;
            // num8 to num10 and num11 to num13 are reused as the start and end coordinates of
            // whichever segment is being built. num14 to num16 hold label anchors or a copy of the
            // far centre.
            double num8 = 0.0;
            double num9 = 0.0;
            double num10 = 0.0;
            double num11 = 0.0;
            double num12 = 0.0;
            double num13 = 0.0;
            double num14 = 0.0;
            double num15 = 0.0;
            double num16 = 0.0;
            // pp carries the end of the previous segment, so the next one can start there.
            Point3d pp;
            pp = default(Point3d);
            Point3d point3d;
            point3d = default(Point3d);
            Point3d pt;
            pt = default(Point3d);
            // num is the zigzag's half rise. Over the run num5 the diagonal climbs 2 * num = num5
            // * tan(HudieJdRad), so its slope equals tan(HudieJdRad). For num5 = 6, num = 3 *
            // tan(HudieJdRad).
            num = num5 * System.Math.Tan(HudieJdRad) / 2.0;
            // pt starts as the far end centre (Position.X + Length1y, Position.Y), which the far
            // circle and arcs use. The flag layout and the last-label step reassign it before
            // their own use.
            pt = new Point3d(Position.X + Length1y, Position.Y, Position.Z);
            // An offset request survives only when Radius / 2 + num5 + 2 > Length1y. Example:
            // Radius = 4 and num5 = 6 give 10, so Length1y = 8 keeps IsLeft and Length1y = 20
            // clears it. When both flags are set, only IsLeft is tested; if it is cleared, IsRight
            // keeps its value untested. These writes persist into later calls.
            if (IsLeft)
            {
                if (Radius / 2.0 + num5 + 2.0 * num2 > Length1y)
                {
                    IsLeft = true;
                }
                else
                {
                    IsLeft = false;
                }
            }
            else if (IsRight)
            {
                if (Radius / 2.0 + num5 + 2.0 * num2 > Length1y)
                {
                    IsRight = true;
                }
                else
                {
                    IsRight = false;
                }
            }

            int num17 = 0;
            // An offset flag that passes the test forces num3 above Radius / 2, so with a
            // non-negative Radius flag is false in that layout. End circles are built there even
            // without IsDrawCircle, but they are appended at the end only when num7 is nonzero.
            if (num7 != 0 || IsLeft || IsRight)
            {
                if (IsDrawFirst)
                {
                    // Both markers share radius Radius / 2. The far one is centred on pt, still
                    // the far end centre at this point.
                    circle = new Circle(Position, vector3d, Radius / 2.0);
                }

                if (IsDrawLast)
                {
                    circle1 = new Circle(pt, vector3d, Radius / 2.0);
                }

                // Splits what the span leaves after both marker radii and the text width into two
                // equal leads. Example: Length1y = 20, Radius = 4 and num5 = 6 give num2 = 5. The
                // path runs from X + 2 to X + 7, across the zigzag to X + 13 and on to X + 18, the
                // far circle's near edge. With Length1y = 8, num2 is -1 and the leads run
                // backwards.
                num2 = (Length1y - Radius - num5) / 2.0;
                if (!IsLeft && !IsRight)
                {
                    if (!flag)
                    {
                        // With lsym set, the leads cover Length1y - Radius / 2 instead. Example:
                        // Length1y = 20, Radius = 4 and num5 = 6 give num2 = 6. A path starting at
                        // X + 2 then ends at X + 20, the far centre, and one started at X with
                        // lsym = 1 ends at X + 18.
                        if (lsym != 0)
                        {
                            num2 = (Length1y - Radius / 2.0 - num5) / 2.0;
                        }

                        // Start of the first lead. It is the first circle's right edge when that
                        // circle is drawn; otherwise it is pulled back by lsym * Radius / 2, which
                        // changes nothing when lsym is 0.
                        if (IsDrawFirst)
                        {
                            num8 = Position.X + Radius / 2.0;
                        }
                        else
                        {
                            num8 = Position.X + Radius / 2.0 - lsym * Radius / 2.0;
                        }

                        num9 = Position.Y;
                        num10 = vector3d.Z;
                        num11 = num8 + num2;
                        num12 = Position.Y;
                        num13 = vector3d.Z;
                        // Each segment starts where the previous one ended, via pp, so lineBs[0]
                        // to lineBs[4] form one connected path along Position.Y with the zigzag in
                        // its middle.
                        lineBs[0] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                        pp = new Point3d(num11, num12, num13);
                        num11 = pp.X;
                        // Lift-up drops first: lineBs[1] goes down to Position.Y - num, the
                        // diagonal then climbs to Position.Y + num, and lineBs[3] returns to the
                        // baseline. IsLiftUp false swaps the two signs.
                        if (IsLiftUp)
                        {
                            num12 = Position.Y - num;
                        }
                        else
                        {
                            num12 = Position.Y + num;
                        }

                        num13 = vector3d.Z;
                        lineBs[1] = new Line(pp, new Point3d(num11, num12, num13));
                        pp = new Point3d(num11, num12, num13);
                        num11 = pp.X + num5;
                        if (IsLiftUp)
                        {
                            num12 = Position.Y + num;
                        }
                        else
                        {
                            num12 = Position.Y - num;
                        }

                        num13 = vector3d.Z;
                        lineBs[2] = new Line(pp, new Point3d(num11, num12, num13));
                        pp = new Point3d(num11, num12, num13);
                        num11 = pp.X;
                        num12 = Position.Y;
                        num13 = vector3d.Z;
                        // lineBs[3] is vertical, back to Position.Y at the diagonal's far end.
                        // lineBs[4] then runs the second lead of num2 to the end of the path.
                        lineBs[3] = new Line(pp, new Point3d(num11, num12, num13));
                        pp = new Point3d(num11, num12, num13);
                        num11 = pp.X + num2;
                        num12 = Position.Y;
                        num13 = vector3d.Z;
                        lineBs[4] = new Line(pp, new Point3d(num11, num12, num13));
                    }
                    else
                    {
                        // Span with room to spare (flag). The baseline runs between the two circle
                        // edges, and the zigzag is lifted onto a leader at the first circle's
                        // edge. That takes six segments, so the sixth, line5, is created and
                        // appended on its own because lineBs holds five.
                        Line line5 = null;
                        num8 = Position.X + Radius / 2.0;
                        num11 = Position.X + Length1y - Radius / 2.0;
                        num9 = Position.Y;
                        num12 = Position.Y;
                        num10 = Position.Z;
                        num13 = Position.Z;
                        // lineBs[0] alone covers the span, from Position.X + Radius / 2 to
                        // Position.X + Length1y - Radius / 2. pt is then reused to hold its start,
                        // where ShowString[0] is anchored later.
                        lineBs[0] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                        pt = new Point3d(num8, num9, num10);
                        num14 = (num8 + num11) / 2.0;
                        num8 = pt.X;
                        num11 = num8;
                        // The leader rises to num + Radius / 2 above the baseline. The zigzag's
                        // lowest point, num below that level, therefore stays Radius / 2 clear of
                        // the baseline.
                        num12 = Position.Y + num + Radius / 2.0;
                        lineBs[1] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                        double textX, textY, textZ;
                        // Trace with Position at the origin, Radius = 4, num5 = 6, Length1y = 20
                        // and num = 3t, where t = tan(HudieJdRad). The leader runs from (2, 0) to
                        // (2, 3t + 2), then a one-unit step to (3, 3t + 2) and a drop to (3, 2).
                        // The diagonal goes to (9, 6t + 2), and line5 comes down to (9, 3t + 2).
                        if (IsLiftUp)
                        {
                            num9 = num12;
                            num11 += 1.0;
                            lineBs[2] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                            pp = new Point3d(num11, num12, num13);
                            num12 -= num;
                            lineBs[3] = new Line(pp, new Point3d(num11, num12, num13));
                            pp = new Point3d(num11, num12, num13);
                            num11 += num5;
                            num12 = Position.Y + num + Radius / 2.0 + num;
                            num14 = (num8 + num11) / 2.0 - num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            num15 = (num9 + num12) / 2.0 - num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            num16 = Position.Z;
                            // ShowString[1] is anchored at the midpoint ((num8 + num11) / 2, (num9
                            // + num12) / 2), pushed by num6 / 3 * tan / sqrt(1 + tan * tan) on
                            // both axes. That factor equals sin(HudieJdRad) because the angle lies
                            // inside (-PI / 2, PI / 2). In the trace the midpoint is (5.5, 4.5t +
                            // 2).
                            textX = (num8 + num11) / 2.0 + num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            textY = (num9 + num12) / 2.0 + num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            textZ = Position.Z;
                            lineBs[4] = new Line(pp, new Point3d(num11, num12, num13));
                            pp = new Point3d(num11, num12, num13);
                            num12 -= num;
                            line5 = new Line(pp, new Point3d(num11, num12, num13));
                            // line5 is added to the record and the transaction here, ahead of the
                            // shared append steps. It is the only segment of this layout outside
                            // lineBs.
                            BlockTableRecord.AppendEntity(line5);
                            if (!string.IsNullOrEmpty(LayerName))
                            {
                                line5.Layer = LayerName;
                            }

                            line5.ColorIndex = IneColor;
                            acTrans.AddNewlyCreatedDBObject(line5, true);
                        }
                        else
                        {
                            // Lift-down builds the one-unit step and the diagonal toward smaller X
                            // from the leader, instead of toward larger X.
                            num9 = num12;
                            num11 -= 1.0;
                            lineBs[2] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                            pp = new Point3d(num11, num12, num13);
                            num12 -= num;
                            lineBs[3] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num9, num10));
                            pp = new Point3d(num11, num12, num13);
                            num11 -= num5;
                            num12 = Position.Y + num + Radius / 2.0 + num;
                            num14 = (num8 + num11) / 2.0 + num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            num15 = (num9 + num12) / 2.0 + num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            num16 = Position.Z;
                            textX = (num8 + num11) / 2.0 + num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            textY = (num9 + num12) / 2.0 + num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            textZ = Position.Z;
                            lineBs[4] = new Line(pp, new Point3d(num11, num12, num13));
                            pp = new Point3d(num11, num12, num13);
                            num12 -= num;
                            line5 = new Line(pp, new Point3d(num11, num12, num13));
                            if (!string.IsNullOrEmpty(LayerName))
                            {
                                line5.Layer = LayerName;
                            }

                            line5.ColorIndex = IneColor;
                            BlockTableRecord.AppendEntity(line5);
                            acTrans.AddNewlyCreatedDBObject(line5, true);
                        }

                        // ShowString[0] is bottom-centred at pt, which now holds the baseline's
                        // start at the first circle's edge rather than the far end centre.
                        mText = new MText();
                        mText.TextHeight = TextHeight;
                        mText.Contents = ShowString[0];
                        mText.Location = pt;
                        if (IsLiftUp)
                        {
                            mText.Rotation = HudieJdRad;
                        }
                        else
                        {
                            mText.Rotation = HudieJdRadReverse;
                        }

                        mText.Attachment = AttachmentPoint.BottomCenter;
                        // flag is true here, so the later centred-label block skips this layout.
                        // The two labels created here are the ones appended.
                        mText2 = new MText();
                        mText2.TextHeight = TextHeight;
                        mText2.Contents = ShowString[1];
                        mText2.Location = new Point3d(textX, textY, textZ);
                        if (IsLiftUp)
                        {
                            mText2.Rotation = HudieJdRad;
                        }
                        else
                        {
                            mText2.Rotation = HudieJdRadReverse;
                        }

                        mText2.Attachment = AttachmentPoint.TopCenter;
                    }
                }
                else
                {
                    // Offset layout where the span is longer than one marker radius. num17 is -1
                    // for IsLeft and +1 for IsRight and multiplies each horizontal step and
                    // vertical offset, so the left figure mirrors the right one.
                    if (Length1y - Radius / 2.0 > 0.0)
                    {
                        if (IsLeft)
                        {
                            num17 = -1;
                        }

                        if (IsRight)
                        {
                            num17 = 1;
                        }

                        // The baseline omits the marker radius at one end: for IsLeft it spans
                        // Position.X + Radius / 2 to Position.X + Length1y, and for IsRight it
                        // spans Position.X to Position.X + Length1y - Radius / 2. Example: Radius
                        // = 4 and Length1y = 8 give 2..8 or 0..6.
                        if (IsLeft)
                        {
                            num8 = Position.X + Radius / 2.0;
                        }
                        else
                        {
                            num8 = Position.X;
                        }

                        num9 = Position.Y;
                        num10 = vector3d.Z;
                        if (IsLeft)
                        {
                            num11 = Position.X + Length1y;
                        }
                        else
                        {
                            num11 = Position.X + Length1y - Radius / 2.0;
                        }

                        num12 = Position.Y;
                        num13 = vector3d.Z;
                        lineBs[0] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                        // The leader rises from the baseline midpoint, 5 or 3 in that example, to
                        // num + Radius / 2 above Position.Y. The zigzag is built out from there in
                        // the num17 direction.
                        num8 = (num8 + num11) / 2.0;
                        num11 = num8;
                        num12 = Position.Y + num + Radius / 2.0;
                        lineBs[1] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                        pp = new Point3d(num11, num12, num13);
                        num11 += num17;
                        if (IsLiftUp)
                        {
                            num12 -= num17 * num;
                        }
                        else
                        {
                            num12 += num17 * num;
                        }

                        lineBs[2] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                        pp = new Point3d(num11, num12, num13);
                        // The diagonal's run is num17 * num5 and its rise 2 * num17 * num, with
                        // the sign flipped again by IsLiftUp. Its slope magnitude stays
                        // tan(HudieJdRad) in all four combinations.
                        num11 += num17 * num5;
                        if (IsLiftUp)
                        {
                            num12 += 2.0 * num17 * num;
                        }
                        else
                        {
                            num12 -= 2.0 * num17 * num;
                        }

                        lineBs[3] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                        mText = new MText();
                        mText.TextHeight = TextHeight;
                        mText.Contents = ShowString[0];
                        // Label X depends on the side: IsLeft measures from the diagonal's far end
                        // num11, and IsRight from the leader at num8. Each adds half the text
                        // width plus num6 / 3 * sin(HudieJdRad). Both labels share this X. Their Y
                        // offsets use num6 / 3 * cos(HudieJdRad), since 1 / sqrt(1 + tan * tan) is
                        // the cosine here, added for ShowString[0] and subtracted for
                        // ShowString[1].
                        if (IsLeft)
                        {
                            num14 = num11 + num5 / 2.0 + num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            if (IsLiftUp)
                            {
                                num15 = num9 - num + num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            }
                            else
                            {
                                num15 = num9 + num + num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            }
                        }
                        else
                        {
                            num14 = num8 + num5 / 2.0 + num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            if (IsLiftUp)
                            {
                                num15 = num9 + num + num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            }
                            else
                            {
                                num15 = num9 - num + num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            }
                        }

                        num16 = vector3d.Z;
                        mText.Location = new Point3d(num14, num15, num16);
                        // Lift-up labels here take HudieJdRadLoop; lift-down keeps
                        // HudieJdRadReverse, as in every other layout.
                        if (IsLiftUp)
                        {
                            mText.Rotation = HudieJdRadLoop;
                        }
                        else
                        {
                            mText.Rotation = HudieJdRadReverse;
                        }

                        mText.Attachment = AttachmentPoint.BottomCenter;
                        mText2 = new MText();
                        mText2.TextHeight = TextHeight;
                        mText2.Contents = ShowString[1];
                        if (IsLeft)
                        {
                            if (IsLiftUp)
                            {
                                num15 = num9 - num - num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            }
                            else
                            {
                                num15 = num9 + num - num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            }
                        }
                        else if (IsLiftUp)
                        {
                            num15 = num9 + num - num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                        }
                        else
                        {
                            num15 = num9 - num - num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                        }

                        num16 = vector3d.Z;
                        mText2.Location = new Point3d(num14, num15, num16);
                        if (IsLiftUp)
                        {
                            mText2.Rotation = HudieJdRadLoop;
                        }
                        else
                        {
                            mText2.Rotation = HudieJdRadReverse;
                        }

                        mText2.Attachment = AttachmentPoint.TopCenter;
                        pp = new Point3d(num11, num12, num13);
                        num12 = Position.Y + num + Radius / 2.0;
                        lineBs[4] = new Line(pp, new Point3d(num11, num12, num13));
                        if (IneColor != 0)
                        {
                            line4.ColorIndex = IneColor;
                        }

                        if (!string.IsNullOrEmpty(LayerName))
                        {
                            line4.Layer = LayerName;
                        }

                        BlockTableRecord.AppendEntity(line4);
                        acTrans.AddNewlyCreatedDBObject(line4, true);
                    }
                    else
                    {
                        // Span no longer than Radius / 2. num8 starts Radius / 2 from Position.X,
                        // to the right for IsLeft and to the left for IsRight. Each step of the
                        // leader and zigzag moves by num17 along X from there.
                        if (IsLeft)
                        {
                            num17 = -1;
                        }

                        if (IsRight)
                        {
                            num17 = 1;
                        }

                        num10 = vector3d.Z;
                        num13 = vector3d.Z;
                        if (IsLeft)
                        {
                            num8 = Position.X + Radius / 2.0;
                        }

                        if (IsRight)
                        {
                            num8 = Position.X - Radius / 2.0;
                        }

                        num9 = Position.Y;
                        num11 = num8 + num17;
                        num12 = Position.Y + num + Radius / 2.0;
                        lineBs[0] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                        pp = new Point3d(num11, num12, num13);
                        num11 += num17;
                        lineBs[1] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                        pp = new Point3d(point3d.X, num12, num13);
                        if (IsLiftUp)
                        {
                            num12 -= num17 * num;
                        }
                        else
                        {
                            num12 += num17 * num;
                        }

                        lineBs[2] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                        pp = new Point3d(num11, num12, num13);
                        num11 += num17 * num5;
                        if (IsLiftUp)
                        {
                            num12 += 2.0 * num17 * num;
                        }
                        else
                        {
                            num12 -= 2.0 * num17 * num;
                        }

                        lineBs[3] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                        mText = new MText();
                        mText.TextHeight = TextHeight;
                        mText.Contents = ShowString[0];
                        if (IsLeft)
                        {
                            if (IsLiftUp)
                            {
                                num15 = num9 - num + num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            }
                            else
                            {
                                num15 = num9 + num + num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            }
                        }
                        else if (IsLiftUp)
                        {
                            num15 = num9 + num + num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                        }
                        else
                        {
                            num15 = num9 - num + num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                        }

                        num16 = vector3d.Z;
                        mText.Location = new Point3d(num14, num15, num16);
                        if (IsLiftUp)
                        {
                            mText.Rotation = HudieJdRad;
                        }
                        else
                        {
                            mText.Rotation = HudieJdRadReverse;
                        }

                        mText.Attachment = AttachmentPoint.BottomCenter;
                        mText2 = new MText();
                        mText2.TextHeight = TextHeight;
                        mText2.Contents = ShowString[1];
                        if (IsLeft)
                        {
                            num14 = num11 + num5 / 2.0 - num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                        }
                        else
                        {
                            num14 = num8 + num5 / 2.0 - num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                        }

                        if (IsLeft)
                        {
                            if (IsLiftUp)
                            {
                                num15 = num9 - num - num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            }
                            else
                            {
                                num15 = num9 + num - num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            }
                        }
                        else if (IsLiftUp)
                        {
                            num15 = num9 + num - num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                        }
                        else
                        {
                            num15 = num9 - num - num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                        }

                        num16 = vector3d.Z;
                        mText.Location = new Point3d(num14, num15, num16);
                        if (IsLiftUp)
                        {
                            mText.Rotation = HudieJdRad;
                        }
                        else
                        {
                            mText.Rotation = HudieJdRadReverse;
                        }

                        mText.Attachment = AttachmentPoint.BottomCenter;
                        mText2 = new MText();
                        mText2.TextHeight = TextHeight;
                        mText2.Contents = ShowString[1];
                        if (IsLeft)
                        {
                            num14 = num11 + num5 / 2.0 - num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                        }
                        else
                        {
                            num14 = num8 + num5 / 2.0 - num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                        }

                        if (IsLeft)
                        {
                            if (IsLiftUp)
                            {
                                num15 = num9 - num - num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            }
                            else
                            {
                                num15 = num9 + num - num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            }
                        }
                        else if (IsLiftUp)
                        {
                            num15 = num9 + num - num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                        }
                        else
                        {
                            num15 = num9 - num - num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                        }

                        num16 = vector3d.Z;
                        mText2.Location = new Point3d(num14, num15, num16);
                        if (IsLiftUp)
                        {
                            mText2.Rotation = HudieJdRad;
                        }
                        else
                        {
                            mText2.Rotation = HudieJdRadReverse;
                        }

                        mText2.Attachment = AttachmentPoint.TopCenter;
                        pp = new Point3d(num11, num12, num13);
                        num12 = Position.Y + num + Radius / 2.0;
                        lineBs[4] = new Line(pp, new Point3d(num11, num12, num13));
                    }

                    if (IneColor != 0)
                    {
                        lineBs[0].ColorIndex = IneColor;
                        lineBs[1].ColorIndex = IneColor;
                        lineBs[2].ColorIndex = IneColor;
                        lineBs[3].ColorIndex = IneColor;
                        lineBs[4].ColorIndex = IneColor;
                        if (IsDrawFirst)
                        {
                            circle.ColorIndex = IneColor;
                        }

                        if (IsDrawLast)
                        {
                            circle1.ColorIndex = IneColor;
                        }
                    }
                }
            }
            else
            {
                // Arc-and-chord layout, reached only with num7 zero and neither offset flag, so
                // num3 >= 0 is the overrun to remove. Each marker loses num3 / 2 on both sides to
                // a vertical chord at Radius / 2 - num3 / 2 from its centre, and two arcs close
                // the rest. If num3 exceeds 2 * Radius, Math.Acos and the square roots return NaN.
                if (IsDrawFirst)
                {
                    // The start angle acos((Radius - num3) / Radius) is where the circle meets the
                    // chord, since (Radius - num3) / Radius equals (Radius / 2 - num3 / 2) /
                    // (Radius / 2). Example: Radius = 4 and num3 = 2 give acos(0.5). arc runs from
                    // that angle to PI minus it over the top and arc2 takes the mirrored span
                    // underneath; both end at (±1, ±sqrt(3)) from the centre.
                    arc = new Arc(Position, Radius / 2.0, System.Math.Acos((Radius - num3) / Radius), System.Math.PI - System.Math.Acos((Radius - num3) / Radius));
                    arc2 = new Arc(Position, Radius / 2.0, System.Math.PI + System.Math.Acos((Radius - num3) / Radius), System.Math.PI * 2.0 - System.Math.Acos((Radius - num3) / Radius));
                }

                if (IsDrawLast)
                {
                    // The far marker uses pt, still the far end centre here, copied into num14 and
                    // num15 for the chord formulas below.
                    num14 = pt.X;
                    num15 = pt.Y;
                    arc3 = new Arc(pt, Radius / 2.0, System.Math.Acos((Radius - num3) / Radius), System.Math.PI - System.Math.Acos((Radius - num3) / Radius));
                    arc4 = new Arc(pt, Radius / 2.0, System.Math.PI + System.Math.Acos((Radius - num3) / Radius), System.Math.PI * 2.0 - System.Math.Acos((Radius - num3) / Radius));
                }

                if (IsDrawFirst)
                {
                    // Each chord is vertical at X = centre ± (Radius / 2 - num3 / 2), with
                    // half-height sqrt(Radius * Radius / 4 - offset * offset). For Radius = 4 and
                    // num3 = 2 that is X = ±1 with half-height sqrt(3), matching the arc endpoints
                    // so the pieces join.
                    num8 = Position.X + (Radius / 2.0 - num3 / 2.0);
                    num9 = Position.Y + System.Math.Sqrt(Radius * Radius / 4.0 - (Radius / 2.0 - num3 / 2.0) * (Radius / 2.0 - num3 / 2.0));
                    num10 = vector3d.Z;
                    num11 = Position.X + (Radius / 2.0 - num3 / 2.0);
                    num12 = Position.Y - System.Math.Sqrt(Radius * Radius / 4.0 - (Radius / 2.0 - num3 / 2.0) * (Radius / 2.0 - num3 / 2.0));
                    num13 = vector3d.Z;
                    line = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                    num8 = Position.X - (Radius / 2.0 - num3 / 2.0);
                    num9 = Position.Y + System.Math.Sqrt(Radius * Radius / 4.0 - (Radius / 2.0 - num3 / 2.0) * (Radius / 2.0 - num3 / 2.0));
                    num10 = vector3d.Z;
                    num11 = Position.X - (Radius / 2.0 - num3 / 2.0);
                    num12 = Position.Y - System.Math.Sqrt(Radius * Radius / 4.0 - (Radius / 2.0 - num3 / 2.0) * (Radius / 2.0 - num3 / 2.0));
                    num13 = vector3d.Z;
                    line1 = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                }

                if (IsDrawLast)
                {
                    num8 = num14 + (Radius / 2.0 - num3 / 2.0);
                    num9 = num15 + System.Math.Sqrt(Radius * Radius / 4.0 - (Radius / 2.0 - num3 / 2.0) * (Radius / 2.0 - num3 / 2.0));
                    num10 = vector3d.Z;
                    num11 = num14 + (Radius / 2.0 - num3 / 2.0);
                    num12 = num15 - System.Math.Sqrt(Radius * Radius / 4.0 - (Radius / 2.0 - num3 / 2.0) * (Radius / 2.0 - num3 / 2.0));
                    num13 = vector3d.Z;
                    line2 = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                    num8 = num14 - (Radius / 2.0 - num3 / 2.0);
                    num9 = num15 + System.Math.Sqrt(Radius * Radius / 4.0 - (Radius / 2.0 - num3 / 2.0) * (Radius / 2.0 - num3 / 2.0));
                    num10 = vector3d.Z;
                    num11 = num14 - (Radius / 2.0 - num3 / 2.0);
                    num12 = num15 - System.Math.Sqrt(Radius * Radius / 4.0 - (Radius / 2.0 - num3 / 2.0) * (Radius / 2.0 - num3 / 2.0));
                    num13 = vector3d.Z;
                    line3 = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                }

                // The path starts on the first marker's inner chord, and num2 is still 1.0. Its
                // end works out to Position.X + Length1y - Radius / 2 + num3 / 2, exactly the far
                // marker's inner chord. Example: Radius = 4, num5 = 6 and Length1y = 10 give num3
                // = 2. The path runs from 1 to 2, across the zigzag to 8, then to 9, and the far
                // chord stands at 10 - 1.
                num8 = Position.X + (Radius / 2.0 - num3 / 2.0);
                num9 = Position.Y;
                num10 = vector3d.Z;
                num11 = num8 + num2;
                num12 = Position.Y;
                num13 = vector3d.Z;
                lineBs[0] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                num8 = num11;
                num9 = Position.Y;
                num10 = vector3d.Z;
                num11 = num8;
                if (IsLiftUp)
                {
                    num12 = Position.Y - num;
                }
                else
                {
                    num12 = Position.Y + num;
                }

                num13 = vector3d.Z;
                lineBs[1] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                pp = new Point3d(num11, num12, num13);
                // The diagonal's far X is measured from num8, the end of the first lead, so
                // lineBs[2] runs exactly num5 across.
                num11 = num8 + num5;
                if (IsLiftUp)
                {
                    num12 = Position.Y + num;
                }
                else
                {
                    num12 = Position.Y - num;
                }

                num13 = vector3d.Z;
                lineBs[2] = new Line(pp, new Point3d(num11, num12, num13));
                pp = new Point3d(num11, num12, num13);
                num11 = pp.X;
                num12 = Position.Y;
                num13 = vector3d.Z;
                lineBs[3] = new Line(pp, new Point3d(num11, num12, num13));
                pp = new Point3d(num11, num12, num13);
                num11 = pp.X + num2;
                num12 = Position.Y;
                num13 = vector3d.Z;
                lineBs[4] = new Line(pp, new Point3d(num11, num12, num13));
                if (IneColor != 0)
                {
                    lineBs[0].ColorIndex = IneColor;
                    lineBs[1].ColorIndex = IneColor;
                    lineBs[2].ColorIndex = IneColor;
                    lineBs[3].ColorIndex = IneColor;
                    lineBs[4].ColorIndex = IneColor;
                    if (IsDrawFirst)
                    {
                        line.ColorIndex = IneColor;
                        line1.ColorIndex = IneColor;
                        arc.ColorIndex = IneColor;
                        arc2.ColorIndex = IneColor;
                    }

                    if (IsDrawLast)
                    {
                        line2.ColorIndex = IneColor;
                        line3.ColorIndex = IneColor;
                        arc3.ColorIndex = IneColor;
                        arc4.ColorIndex = IneColor;
                    }
                }
            }

            // ShowString[2] is turned a quarter turn (PI / 2) and centred on Position, the first
            // marker's centre.
            if (IsDrawFirst)
            {
                mText3 = new MText();
                mText3.TextHeight = TextHeight;
                mText3.Contents = ShowString[2];
                mText3.Location = Position;
                mText3.Rotation = System.Math.PI / 2.0;
                mText3.Attachment = AttachmentPoint.MiddleCenter;
            }

            // Reached by exactly the layouts that have not yet built mText and mText2, the centred
            // circle layout without room and the arc layout. This block creates both labels for
            // them.
            if (!IsLeft && !IsRight && !flag)
            {
                mText2 = new MText();
                mText2.TextHeight = TextHeight;
                mText2.Contents = ShowString[1];
                // Anchor for ShowString[1]: the zigzag's middle, moved left by num6 / 3 *
                // sin(HudieJdRad) and down by num6 / 3 * cos(HudieJdRad), top-centred so the text
                // hangs below. For Length1y = 20 the middle is Position.X + 10, halfway between
                // circle edges at 2 and 18.
                num14 = Position.X + Length1y / 2.0 - num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                num15 = Position.Y - num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                num16 = vector3d.Z;
                if (lsym != 0)
                {
                    // With lsym set, the middle follows the stretched path. Without IsDrawFirst
                    // the path runs from X to X + Length1y - Radius / 2, so its middle is
                    // (Length1y - Radius / 2) / 2; with IsDrawFirst it sits Radius / 2 further
                    // right. Example: 20 and 4 give 9 and 11.
                    num14 = Position.X + (Length1y - Radius / 2.0) / 2.0 - num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                    if (IsDrawFirst)
                    {
                        num14 = Position.X + Radius / 2.0 + (Length1y - Radius / 2.0) / 2.0 - num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                    }
                }

                mText2.Location = new Point3d(num14, num15, num16);
                if (IsLiftUp)
                {
                    mText2.Rotation = HudieJdRad;
                }
                else
                {
                    mText2.Rotation = HudieJdRadReverse;
                }

                mText2.Attachment = AttachmentPoint.TopCenter;
                // The ShowString[0] label mirrors it across the baseline, above the midpoint.
                mText = new MText();
                mText.TextHeight = TextHeight;
                mText.Contents = ShowString[0];
                // Point reflection of the ShowString[1] anchor through the zigzag's middle on the
                // baseline. X gains 2 * num6 / 3 * sin(HudieJdRad) and Y becomes 2 * Position.Y -
                // num15. The copied rotation keeps both labels parallel.
                mText.Location = new Point3d(num14 + 2.0 * num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad)), 2.0 * Position.Y - num15, num16);
                mText.Rotation = mText2.Rotation;
                mText.Attachment = AttachmentPoint.BottomCenter;
            }

            if (IsDrawLast)
            {
                // pt is reset only for its Y and Z. ShowString[3] is centred at (Position.X +
                // Length1y, Position.Y) on the far marker, unrotated.
                pt = new Point3d(Position.X, Position.Y, Position.Z);
                num14 = Position.X + Length1y;
                mText4 = new MText();
                mText4.TextHeight = TextHeight;
                mText4.Contents = ShowString[3];
                mText4.Location = new Point3d(num14, pt.Y, pt.Z);
                mText4.Attachment = AttachmentPoint.MiddleCenter;
            }

            // num7 chooses full circles at the ends. Otherwise the arc and chord pieces are used,
            // and only in the centred layout.
            if (num7 != 0)
            {
                // A nonzero num7 always sent the layout into the circle branch, where these
                // circles were built under the same IsDrawFirst and IsDrawLast guards.
                if (IsDrawFirst)
                {
                    if (!string.IsNullOrEmpty(LayerName))
                    {
                        circle.Layer = LayerName;
                    }

                    circle.ColorIndex = IneColor;
                    BlockTableRecord.AppendEntity(circle);
                    acTrans.AddNewlyCreatedDBObject(circle, true);
                }

                if (IsDrawLast)
                {
                    if (!string.IsNullOrEmpty(LayerName))
                    {
                        circle1.Layer = LayerName;
                    }

                    circle1.ColorIndex = IneColor;
                    BlockTableRecord.AppendEntity(circle1);
                    acTrans.AddNewlyCreatedDBObject(circle1, true);
                }
            }
            else if (!IsLeft && !IsRight)
            {
                // Reached exactly when num7 is zero and no offset flag is kept, which is the arc
                // layout, so every arc and chord guarded here was built. In an offset layout with
                // num7 zero, no end marker is appended.
                if (IsDrawLast)
                {
                    if (!string.IsNullOrEmpty(LayerName))
                    {
                        arc3.Layer = LayerName;
                        arc4.Layer = LayerName;
                        line2.Layer = LayerName;
                        line3.Layer = LayerName;
                    }

                    arc3.ColorIndex = IneColor;
                    arc4.ColorIndex = IneColor;
                    line2.ColorIndex = IneColor;
                    line3.ColorIndex = IneColor;
                    BlockTableRecord.AppendEntity(arc3);
                    BlockTableRecord.AppendEntity(arc4);
                    BlockTableRecord.AppendEntity(line2);
                    BlockTableRecord.AppendEntity(line3);
                    acTrans.AddNewlyCreatedDBObject(arc3, true);
                    acTrans.AddNewlyCreatedDBObject(arc4, true);
                    acTrans.AddNewlyCreatedDBObject(line2, true);
                    acTrans.AddNewlyCreatedDBObject(line3, true);
                }

                if (IsDrawFirst)
                {
                    if (!string.IsNullOrEmpty(LayerName))
                    {
                        arc.Layer = LayerName;
                        arc2.Layer = LayerName;
                        line.Layer = LayerName;
                        line1.Layer = LayerName;
                    }

                    arc.ColorIndex = IneColor;
                    arc2.ColorIndex = IneColor;
                    line.ColorIndex = IneColor;
                    line1.ColorIndex = IneColor;
                    BlockTableRecord.AppendEntity(arc);
                    BlockTableRecord.AppendEntity(arc2);
                    BlockTableRecord.AppendEntity(line);
                    BlockTableRecord.AppendEntity(line1);
                    acTrans.AddNewlyCreatedDBObject(arc, true);
                    acTrans.AddNewlyCreatedDBObject(arc2, true);
                    acTrans.AddNewlyCreatedDBObject(line, true);
                    acTrans.AddNewlyCreatedDBObject(line1, true);
                }
            }

            // All five lineBs slots are appended unconditionally, so each layout branch has to
            // fill every slot; a null slot throws here.
            for (int i = 0; i < 5; i++)
            {
                if (!string.IsNullOrEmpty(LayerName))
                {
                    lineBs[i].Layer = LayerName;
                }

                lineBs[i].ColorIndex = IneColor;
                BlockTableRecord.AppendEntity(lineBs[i]);
                acTrans.AddNewlyCreatedDBObject(lineBs[i], true);
            }

            if (IsDrawFirst)
            {
                if (!string.IsNullOrEmpty(LayerName))
                {
                    mText3.Layer = LayerName;
                }

                mText3.ColorIndex = IneColor;
                BlockTableRecord.AppendEntity(mText3);
                acTrans.AddNewlyCreatedDBObject(mText3, true);
            }

            // mText and mText2 are appended on every path. This holds because each layout either
            // builds them itself or falls into the centred-label block.
            if (!string.IsNullOrEmpty(LayerName))
            {
                mText.Layer = LayerName;
                mText2.Layer = LayerName;
            }

            mText.ColorIndex = IneColor;
            mText2.ColorIndex = IneColor;
            BlockTableRecord.AppendEntity(mText);
            BlockTableRecord.AppendEntity(mText2);
            acTrans.AddNewlyCreatedDBObject(mText, true);
            acTrans.AddNewlyCreatedDBObject(mText2, true);
            if (IsDrawLast)
            {
                if (!string.IsNullOrEmpty(LayerName))
                {
                    mText4.Layer = LayerName;
                }

                mText4.ColorIndex = IneColor;
                BlockTableRecord.AppendEntity(mText4);
                acTrans.AddNewlyCreatedDBObject(mText4, true);
            }
        }

        /// <summary>
        /// 创建对象
        /// </summary>
        /// <param name="wd">缓冲区</param>
        public void Create(WorldDraw wd)
        {
            // Same geometry as the Transaction overload, but every entity is passed to
            // wd.Geometry.Draw and none is added to a database, so BlockTableRecord is never read.
            // The in-memory entities only carry shape, layer and colour for the draw calls.
            Circle circle = null;
            Circle circle1 = null;
            Line line = null;
            Line line1 = null;
            Line line2 = null;
            Line line3 = null;
            Line line4 = null;
            Line[] lineBs = new Line[5];
            MText mText = null;
            MText mText2 = null;
            MText mText3 = null;
            MText mText4 = null;
            Arc arc = null;
            Arc arc2 = null;
            Arc arc3 = null;
            Arc arc4 = null;

            double Length1y = Length;
            Vector3d vector3d = new Vector3d(0.0, 0.0, 1.0);
            double num = 0.0;
            double num2 = 1.0;
            // Runs on every call, so the text extents, and with them all the spacing, follow the
            // current TextHeight each time.
            Extents2d extents2d = Common.CADCommon.FromAcDbTextStyleAndExtents(StyleSizeStandard, TextHeight);
            double num3 = 0.0;
            bool flag = false;

            double num5 = extents2d.MaxPoint.X - extents2d.MinPoint.X;
            double num6 = extents2d.MaxPoint.Y - extents2d.MinPoint.Y;
            // Same overrun test as the other overload. Example: num5 = 8, Radius = 2 and Length1y
            // = 12 give 8 + 2 + 2 - 12 = 0, which is not negative, so flag stays false. Without
            // IsDrawCircle the arc layout then runs with nothing trimmed: the chords shrink to
            // points and each arc covers a full half circle.
            num3 = num5 + 2.0 * num2 + Radius - Length1y;
            if (num3 < 0.0)
            {
                flag = true;
            }

            // Full circles when IsDrawCircle is set or the span leaves room for them (flag); the
            // offset layouts take that branch too. Otherwise the centred layout cuts both end
            // circles by the shortfall num3 into arc and chord pieces.
            int num7 = IsDrawCircle || flag ? 1 : 0;
            double num8 = 0.0;
            double num9 = 0.0;
            double num10 = 0.0;
            double num11 = 0.0;
            double num12 = 0.0;
            double num13 = 0.0;
            double num14 = 0.0;
            double num15 = 0.0;
            double num16 = 0.0;
            Point3d pp;
            pp = default(Point3d);
            Point3d point3d;
            point3d = default(Point3d);
            Point3d pt;
            pt = default(Point3d);
            // Half rise of the zigzag, recomputed from this call's num5.
            num = num5 * System.Math.Tan(HudieJdRad) / 2.0;
            pt = new Point3d(Position.X + Length1y, Position.Y, Position.Z);
            // Same keep-or-clear test as the other overload. Because it writes the fields during a
            // draw, a cleared IsLeft or IsRight stays cleared for every later draw or Create call
            // on this object.
            if (IsLeft)
            {
                if (Radius / 2.0 + num5 + 2.0 * num2 > Length1y)
                {
                    IsLeft = true;
                }
                else
                {
                    IsLeft = false;
                }
            }
            else if (IsRight)
            {
                if (Radius / 2.0 + num5 + 2.0 * num2 > Length1y)
                {
                    IsRight = true;
                }
                else
                {
                    IsRight = false;
                }
            }

            int num17 = 0;
            // Circle branch, entered for forced circles, a span with room, or a kept offset flag.
            if (num7 != 0 || IsLeft || IsRight)
            {
                if (IsDrawFirst)
                {
                    circle = new Circle(Position, vector3d, Radius / 2.0);
                }

                if (IsDrawLast)
                {
                    circle1 = new Circle(pt, vector3d, Radius / 2.0);
                }

                // Example: Length1y = 30, Radius = 6 and num5 = 10 give num2 = 7. The leads cover
                // X + 3 to X + 10 and X + 20 to X + 27, ending on the far circle's edge at 30 - 3.
                num2 = (Length1y - Radius - num5) / 2.0;
                if (!IsLeft && !IsRight)
                {
                    if (!flag)
                    {
                        if (lsym != 0)
                        {
                            num2 = (Length1y - Radius / 2.0 - num5) / 2.0;
                        }

                        if (IsDrawFirst)
                        {
                            num8 = Position.X + Radius / 2.0;
                        }
                        else
                        {
                            num8 = Position.X + Radius / 2.0 - lsym * Radius / 2.0;
                        }

                        num9 = Position.Y;
                        num10 = vector3d.Z;
                        num11 = num8 + num2;
                        num12 = Position.Y;
                        num13 = vector3d.Z;
                        // The five lineBs segments are chained end to end through pp, forming the
                        // same path the Transaction overload builds.
                        lineBs[0] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                        pp = new Point3d(num11, num12, num13);
                        num11 = pp.X;
                        if (IsLiftUp)
                        {
                            num12 = Position.Y - num;
                        }
                        else
                        {
                            num12 = Position.Y + num;
                        }

                        num13 = vector3d.Z;
                        lineBs[1] = new Line(pp, new Point3d(num11, num12, num13));
                        pp = new Point3d(num11, num12, num13);
                        num11 = pp.X + num5;
                        if (IsLiftUp)
                        {
                            num12 = Position.Y + num;
                        }
                        else
                        {
                            num12 = Position.Y - num;
                        }

                        num13 = vector3d.Z;
                        lineBs[2] = new Line(pp, new Point3d(num11, num12, num13));
                        pp = new Point3d(num11, num12, num13);
                        num11 = pp.X;
                        num12 = Position.Y;
                        num13 = vector3d.Z;
                        lineBs[3] = new Line(pp, new Point3d(num11, num12, num13));
                        pp = new Point3d(num11, num12, num13);
                        num11 = pp.X + num2;
                        num12 = Position.Y;
                        num13 = vector3d.Z;
                        lineBs[4] = new Line(pp, new Point3d(num11, num12, num13));
                    }
                    else
                    {
                        // Flag layout with the raised leader. line5 is drawn inside the branch
                        // below, ahead of the baseline and markers drawn at the end.
                        Line line5 = null;
                        num8 = Position.X + Radius / 2.0;
                        num11 = Position.X + Length1y - Radius / 2.0;
                        num9 = Position.Y;
                        num12 = Position.Y;
                        num10 = Position.Z;
                        num13 = Position.Z;
                        lineBs[0] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                        pt = new Point3d(num8, num9, num10);
                        num14 = (num8 + num11) / 2.0;
                        num8 = pt.X;
                        num11 = num8;
                        num12 = Position.Y + num + Radius / 2.0;
                        lineBs[1] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                        double textX, textY, textZ;
                        if (IsLiftUp)
                        {
                            num9 = num12;
                            num11 += 1.0;
                            lineBs[2] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                            pp = new Point3d(num11, num12, num13);
                            num12 -= num;
                            lineBs[3] = new Line(pp, new Point3d(num11, num12, num13));
                            pp = new Point3d(num11, num12, num13);
                            num11 += num5;
                            num12 = Position.Y + num + Radius / 2.0 + num;
                            num14 = (num8 + num11) / 2.0 - num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            num15 = (num9 + num12) / 2.0 - num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            num16 = Position.Z;
                            textX = (num8 + num11) / 2.0 + num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            textY = (num9 + num12) / 2.0 + num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            textZ = Position.Z;
                            lineBs[4] = new Line(pp, new Point3d(num11, num12, num13));
                            pp = new Point3d(num11, num12, num13);
                            num12 -= num;
                            line5 = new Line(pp, new Point3d(num11, num12, num13));
                            if (!string.IsNullOrEmpty(LayerName))
                            {
                                line5.Layer = LayerName;
                            }

                            line5.ColorIndex = IneColor;
                            // Drawn at once rather than stored in lineBs, which has no sixth slot.
                            wd.Geometry.Draw(line5);
                        }
                        else
                        {
                            num9 = num12;
                            num11 -= 1.0;
                            lineBs[2] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                            pp = new Point3d(num11, num12, num13);
                            num12 -= num;
                            lineBs[3] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num9, num10));
                            pp = new Point3d(num11, num12, num13);
                            num11 -= num5;
                            num12 = Position.Y + num + Radius / 2.0 + num;
                            num14 = (num8 + num11) / 2.0 + num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            num15 = (num9 + num12) / 2.0 + num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            num16 = Position.Z;
                            textX = (num8 + num11) / 2.0 + num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            textY = (num9 + num12) / 2.0 + num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            textZ = Position.Z;
                            lineBs[4] = new Line(pp, new Point3d(num11, num12, num13));
                            pp = new Point3d(num11, num12, num13);
                            num12 -= num;
                            line5 = new Line(pp, new Point3d(num11, num12, num13));
                            if (!string.IsNullOrEmpty(LayerName))
                            {
                                line5.Layer = LayerName;
                            }

                            line5.ColorIndex = IneColor;
                            wd.Geometry.Draw(line5);
                        }

                        mText = new MText();
                        mText.TextHeight = TextHeight;
                        mText.Contents = ShowString[0];
                        mText.Location = pt;
                        if (IsLiftUp)
                        {
                            mText.Rotation = HudieJdRad;
                        }
                        else
                        {
                            mText.Rotation = HudieJdRadReverse;
                        }

                        mText.Attachment = AttachmentPoint.BottomCenter;
                        mText2 = new MText();
                        mText2.TextHeight = TextHeight;
                        mText2.Contents = ShowString[1];
                        mText2.Location = new Point3d(textX, textY, textZ);
                        if (IsLiftUp)
                        {
                            mText2.Rotation = HudieJdRad;
                        }
                        else
                        {
                            mText2.Rotation = HudieJdRadReverse;
                        }

                        mText2.Attachment = AttachmentPoint.TopCenter;
                    }
                }
                else
                {
                    // Offset layout with a span longer than Radius / 2. num17 sets the side: -1
                    // for IsLeft, +1 for IsRight.
                    if (Length1y - Radius / 2.0 > 0.0)
                    {
                        if (IsLeft)
                        {
                            num17 = -1;
                        }

                        if (IsRight)
                        {
                            num17 = 1;
                        }

                        if (IsLeft)
                        {
                            num8 = Position.X + Radius / 2.0;
                        }
                        else
                        {
                            num8 = Position.X;
                        }

                        num9 = Position.Y;
                        num10 = vector3d.Z;
                        if (IsLeft)
                        {
                            num11 = Position.X + Length1y;
                        }
                        else
                        {
                            num11 = Position.X + Length1y - Radius / 2.0;
                        }

                        num12 = Position.Y;
                        num13 = vector3d.Z;
                        lineBs[0] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                        // The leader foot sits at the baseline midpoint. For IsLeft with Radius =
                        // 4 and Length1y = 8, the baseline covers 2..8 and the leader stands at 5.
                        num8 = (num8 + num11) / 2.0;
                        num11 = num8;
                        num12 = Position.Y + num + Radius / 2.0;
                        lineBs[1] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                        pp = new Point3d(num11, num12, num13);
                        num11 += num17;
                        if (IsLiftUp)
                        {
                            num12 -= num17 * num;
                        }
                        else
                        {
                            num12 += num17 * num;
                        }

                        lineBs[2] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                        pp = new Point3d(num11, num12, num13);
                        // The diagonal reaches num5 further in the num17 direction, rising or
                        // falling 2 * num depending on IsLiftUp.
                        num11 += num17 * num5;
                        if (IsLiftUp)
                        {
                            num12 += 2.0 * num17 * num;
                        }
                        else
                        {
                            num12 -= 2.0 * num17 * num;
                        }

                        lineBs[3] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                        mText = new MText();
                        mText.TextHeight = TextHeight;
                        mText.Contents = ShowString[0];
                        if (IsLeft)
                        {
                            num14 = num11 + num5 / 2.0 + num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            if (IsLiftUp)
                            {
                                num15 = num9 - num + num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            }
                            else
                            {
                                num15 = num9 + num + num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            }
                        }
                        else
                        {
                            num14 = num8 + num5 / 2.0 + num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            if (IsLiftUp)
                            {
                                num15 = num9 + num + num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            }
                            else
                            {
                                num15 = num9 - num + num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            }
                        }

                        num16 = vector3d.Z;
                        mText.Location = new Point3d(num14, num15, num16);
                        if (IsLiftUp)
                        {
                            mText.Rotation = HudieJdRadLoop;
                        }
                        else
                        {
                            mText.Rotation = HudieJdRadReverse;
                        }

                        mText.Attachment = AttachmentPoint.BottomCenter;
                        mText2 = new MText();
                        mText2.TextHeight = TextHeight;
                        mText2.Contents = ShowString[1];
                        if (IsLeft)
                        {
                            if (IsLiftUp)
                            {
                                num15 = num9 - num - num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            }
                            else
                            {
                                num15 = num9 + num - num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            }
                        }
                        else if (IsLiftUp)
                        {
                            num15 = num9 + num - num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                        }
                        else
                        {
                            num15 = num9 - num - num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                        }

                        num16 = vector3d.Z;
                        mText2.Location = new Point3d(num14, num15, num16);
                        if (IsLiftUp)
                        {
                            mText2.Rotation = HudieJdRadLoop;
                        }
                        else
                        {
                            mText2.Rotation = HudieJdRadReverse;
                        }

                        mText2.Attachment = AttachmentPoint.TopCenter;
                        pp = new Point3d(num11, num12, num13);
                        num12 = Position.Y + num + Radius / 2.0;
                        lineBs[4] = new Line(pp, new Point3d(num11, num12, num13));
                        if (IneColor != 0)
                        {
                            line4.ColorIndex = IneColor;
                        }

                        if (!string.IsNullOrEmpty(LayerName))
                        {
                            line4.Layer = LayerName;
                        }

                        wd.Geometry.Draw(line4);
                    }
                    else
                    {
                        if (IsLeft)
                        {
                            num17 = -1;
                        }

                        if (IsRight)
                        {
                            num17 = 1;
                        }

                        num10 = vector3d.Z;
                        num13 = vector3d.Z;
                        if (IsLeft)
                        {
                            num8 = Position.X + Radius / 2.0;
                        }

                        if (IsRight)
                        {
                            num8 = Position.X - Radius / 2.0;
                        }

                        num9 = Position.Y;
                        num11 = num8 + num17;
                        num12 = Position.Y + num + Radius / 2.0;
                        lineBs[0] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                        pp = new Point3d(num11, num12, num13);
                        num11 += num17;
                        lineBs[1] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                        pp = new Point3d(point3d.X, num12, num13);
                        if (IsLiftUp)
                        {
                            num12 -= num17 * num;
                        }
                        else
                        {
                            num12 += num17 * num;
                        }

                        lineBs[2] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                        pp = new Point3d(num11, num12, num13);
                        num11 += num17 * num5;
                        if (IsLiftUp)
                        {
                            num12 += 2.0 * num17 * num;
                        }
                        else
                        {
                            num12 -= 2.0 * num17 * num;
                        }

                        lineBs[3] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                        mText = new MText();
                        mText.TextHeight = TextHeight;
                        mText.Contents = ShowString[0];
                        if (IsLeft)
                        {
                            if (IsLiftUp)
                            {
                                num15 = num9 - num + num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            }
                            else
                            {
                                num15 = num9 + num + num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            }
                        }
                        else if (IsLiftUp)
                        {
                            num15 = num9 + num + num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                        }
                        else
                        {
                            num15 = num9 - num + num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                        }

                        num16 = vector3d.Z;
                        mText.Location = new Point3d(num14, num15, num16);
                        if (IsLiftUp)
                        {
                            mText.Rotation = HudieJdRad;
                        }
                        else
                        {
                            mText.Rotation = HudieJdRadReverse;
                        }

                        mText.Attachment = AttachmentPoint.BottomCenter;
                        mText2 = new MText();
                        mText2.TextHeight = TextHeight;
                        mText2.Contents = ShowString[1];
                        if (IsLeft)
                        {
                            num14 = num11 + num5 / 2.0 - num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                        }
                        else
                        {
                            num14 = num8 + num5 / 2.0 - num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                        }

                        if (IsLeft)
                        {
                            if (IsLiftUp)
                            {
                                num15 = num9 - num - num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            }
                            else
                            {
                                num15 = num9 + num - num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            }
                        }
                        else if (IsLiftUp)
                        {
                            num15 = num9 + num - num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                        }
                        else
                        {
                            num15 = num9 - num - num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                        }

                        num16 = vector3d.Z;
                        mText.Location = new Point3d(num14, num15, num16);
                        if (IsLiftUp)
                        {
                            mText.Rotation = HudieJdRad;
                        }
                        else
                        {
                            mText.Rotation = HudieJdRadReverse;
                        }

                        mText.Attachment = AttachmentPoint.BottomCenter;
                        mText2 = new MText();
                        mText2.TextHeight = TextHeight;
                        mText2.Contents = ShowString[1];
                        if (IsLeft)
                        {
                            num14 = num11 + num5 / 2.0 - num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                        }
                        else
                        {
                            num14 = num8 + num5 / 2.0 - num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                        }

                        if (IsLeft)
                        {
                            if (IsLiftUp)
                            {
                                num15 = num9 - num - num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            }
                            else
                            {
                                num15 = num9 + num - num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                            }
                        }
                        else if (IsLiftUp)
                        {
                            num15 = num9 + num - num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                        }
                        else
                        {
                            num15 = num9 - num - num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                        }

                        num16 = vector3d.Z;
                        mText2.Location = new Point3d(num14, num15, num16);
                        if (IsLiftUp)
                        {
                            mText2.Rotation = HudieJdRad;
                        }
                        else
                        {
                            mText2.Rotation = HudieJdRadReverse;
                        }

                        mText2.Attachment = AttachmentPoint.TopCenter;
                        pp = new Point3d(num11, num12, num13);
                        num12 = Position.Y + num + Radius / 2.0;
                        lineBs[4] = new Line(pp, new Point3d(num11, num12, num13));
                    }

                    if (IneColor != 0)
                    {
                        lineBs[0].ColorIndex = IneColor;
                        lineBs[1].ColorIndex = IneColor;
                        lineBs[2].ColorIndex = IneColor;
                        lineBs[3].ColorIndex = IneColor;
                        lineBs[4].ColorIndex = IneColor;
                        if (IsDrawFirst)
                        {
                            circle.ColorIndex = IneColor;
                        }

                        if (IsDrawLast)
                        {
                            circle1.ColorIndex = IneColor;
                        }
                    }
                }
            }
            else
            {
                if (IsDrawFirst)
                {
                    // Arc pieces for the first marker. Their endpoints meet the chords built just
                    // below.
                    arc = new Arc(Position, Radius / 2.0, System.Math.Acos((Radius - num3) / Radius), System.Math.PI - System.Math.Acos((Radius - num3) / Radius));
                    arc2 = new Arc(Position, Radius / 2.0, System.Math.PI + System.Math.Acos((Radius - num3) / Radius), System.Math.PI * 2.0 - System.Math.Acos((Radius - num3) / Radius));
                }

                if (IsDrawLast)
                {
                    num14 = pt.X;
                    num15 = pt.Y;
                    arc3 = new Arc(pt, Radius / 2.0, System.Math.Acos((Radius - num3) / Radius), System.Math.PI - System.Math.Acos((Radius - num3) / Radius));
                    arc4 = new Arc(pt, Radius / 2.0, System.Math.PI + System.Math.Acos((Radius - num3) / Radius), System.Math.PI * 2.0 - System.Math.Acos((Radius - num3) / Radius));
                }

                if (IsDrawFirst)
                {
                    // Inner and outer chords of the first marker. For Radius = 6 and num3 = 2 they
                    // stand at X ± 2 with half-height sqrt(9 - 4) = sqrt(5).
                    num8 = Position.X + (Radius / 2.0 - num3 / 2.0);
                    num9 = Position.Y + System.Math.Sqrt(Radius * Radius / 4.0 - (Radius / 2.0 - num3 / 2.0) * (Radius / 2.0 - num3 / 2.0));
                    num10 = vector3d.Z;
                    num11 = Position.X + (Radius / 2.0 - num3 / 2.0);
                    num12 = Position.Y - System.Math.Sqrt(Radius * Radius / 4.0 - (Radius / 2.0 - num3 / 2.0) * (Radius / 2.0 - num3 / 2.0));
                    num13 = vector3d.Z;
                    line = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                    num8 = Position.X - (Radius / 2.0 - num3 / 2.0);
                    num9 = Position.Y + System.Math.Sqrt(Radius * Radius / 4.0 - (Radius / 2.0 - num3 / 2.0) * (Radius / 2.0 - num3 / 2.0));
                    num10 = vector3d.Z;
                    num11 = Position.X - (Radius / 2.0 - num3 / 2.0);
                    num12 = Position.Y - System.Math.Sqrt(Radius * Radius / 4.0 - (Radius / 2.0 - num3 / 2.0) * (Radius / 2.0 - num3 / 2.0));
                    num13 = vector3d.Z;
                    line1 = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                }

                if (IsDrawLast)
                {
                    num8 = num14 + (Radius / 2.0 - num3 / 2.0);
                    num9 = num15 + System.Math.Sqrt(Radius * Radius / 4.0 - (Radius / 2.0 - num3 / 2.0) * (Radius / 2.0 - num3 / 2.0));
                    num10 = vector3d.Z;
                    num11 = num14 + (Radius / 2.0 - num3 / 2.0);
                    num12 = num15 - System.Math.Sqrt(Radius * Radius / 4.0 - (Radius / 2.0 - num3 / 2.0) * (Radius / 2.0 - num3 / 2.0));
                    num13 = vector3d.Z;
                    line2 = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                    num8 = num14 - (Radius / 2.0 - num3 / 2.0);
                    num9 = num15 + System.Math.Sqrt(Radius * Radius / 4.0 - (Radius / 2.0 - num3 / 2.0) * (Radius / 2.0 - num3 / 2.0));
                    num10 = vector3d.Z;
                    num11 = num14 - (Radius / 2.0 - num3 / 2.0);
                    num12 = num15 - System.Math.Sqrt(Radius * Radius / 4.0 - (Radius / 2.0 - num3 / 2.0) * (Radius / 2.0 - num3 / 2.0));
                    num13 = vector3d.Z;
                    line3 = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                }

                // The lead path starts on the first marker's right chord and, as in the
                // Transaction overload, ends exactly on the far marker's left chord.
                num8 = Position.X + (Radius / 2.0 - num3 / 2.0);
                num9 = Position.Y;
                num10 = vector3d.Z;
                num11 = num8 + num2;
                num12 = Position.Y;
                num13 = vector3d.Z;
                lineBs[0] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                num8 = num11;
                num9 = Position.Y;
                num10 = vector3d.Z;
                num11 = num8;
                if (IsLiftUp)
                {
                    num12 = Position.Y - num;
                }
                else
                {
                    num12 = Position.Y + num;
                }

                num13 = vector3d.Z;
                lineBs[1] = new Line(new Point3d(num8, num9, num10), new Point3d(num11, num12, num13));
                pp = new Point3d(num11, num12, num13);
                num11 = num8 + num5;
                if (IsLiftUp)
                {
                    num12 = Position.Y + num;
                }
                else
                {
                    num12 = Position.Y - num;
                }

                num13 = vector3d.Z;
                lineBs[2] = new Line(pp, new Point3d(num11, num12, num13));
                pp = new Point3d(num11, num12, num13);
                num11 = pp.X;
                num12 = Position.Y;
                num13 = vector3d.Z;
                lineBs[3] = new Line(pp, new Point3d(num11, num12, num13));
                pp = new Point3d(num11, num12, num13);
                num11 = pp.X + num2;
                num12 = Position.Y;
                num13 = vector3d.Z;
                lineBs[4] = new Line(pp, new Point3d(num11, num12, num13));
                if (IneColor != 0)
                {
                    lineBs[0].ColorIndex = IneColor;
                    lineBs[1].ColorIndex = IneColor;
                    lineBs[2].ColorIndex = IneColor;
                    lineBs[3].ColorIndex = IneColor;
                    lineBs[4].ColorIndex = IneColor;
                    if (IsDrawFirst)
                    {
                        line.ColorIndex = IneColor;
                        line1.ColorIndex = IneColor;
                        arc.ColorIndex = IneColor;
                        arc2.ColorIndex = IneColor;
                    }

                    if (IsDrawLast)
                    {
                        line2.ColorIndex = IneColor;
                        line3.ColorIndex = IneColor;
                        arc3.ColorIndex = IneColor;
                        arc4.ColorIndex = IneColor;
                    }
                }
            }

            if (IsDrawFirst)
            {
                mText3 = new MText();
                mText3.TextHeight = TextHeight;
                mText3.Contents = ShowString[2];
                mText3.Location = Position;
                mText3.Rotation = System.Math.PI / 2.0;
                mText3.Attachment = AttachmentPoint.MiddleCenter;
            }

            // Centred labels for the layouts that did not build them: the arc layout and the
            // centred circle layout without room.
            if (!IsLeft && !IsRight && !flag)
            {
                mText2 = new MText();
                mText2.TextHeight = TextHeight;
                mText2.Contents = ShowString[1];
                // Example: Length1y = 30 puts the zigzag's middle at Position.X + 15. The label
                // then moves num6 / 3 * sin(HudieJdRad) left and num6 / 3 * cos(HudieJdRad) down
                // from there.
                num14 = Position.X + Length1y / 2.0 - num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                num15 = Position.Y - num6 / 3.0 / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                num16 = vector3d.Z;
                if (lsym != 0)
                {
                    num14 = Position.X + (Length1y - Radius / 2.0) / 2.0 - num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                    if (IsDrawFirst)
                    {
                        num14 = Position.X + Radius / 2.0 + (Length1y - Radius / 2.0) / 2.0 - num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad));
                    }
                }

                mText2.Location = new Point3d(num14, num15, num16);
                if (IsLiftUp)
                {
                    mText2.Rotation = HudieJdRad;
                }
                else
                {
                    mText2.Rotation = HudieJdRadReverse;
                }

                mText2.Attachment = AttachmentPoint.TopCenter;
                // The ShowString[0] label mirrors it across the baseline, above the midpoint.
                mText = new MText();
                mText.TextHeight = TextHeight;
                mText.Contents = ShowString[0];
                mText.Location = new Point3d(num14 + 2.0 * num6 / 3.0 * System.Math.Tan(HudieJdRad) / System.Math.Sqrt(1.0 + System.Math.Tan(HudieJdRad) * System.Math.Tan(HudieJdRad)), 2.0 * Position.Y - num15, num16);
                mText.Rotation = mText2.Rotation;
                mText.Attachment = AttachmentPoint.BottomCenter;
            }

            // Far-end label, unrotated and centred on the far marker.
            if (IsDrawLast)
            {
                pt = new Point3d(Position.X, Position.Y, Position.Z);
                num14 = Position.X + Length1y;
                mText4 = new MText();
                mText4.TextHeight = TextHeight;
                mText4.Contents = ShowString[3];
                mText4.Location = new Point3d(num14, pt.Y, pt.Z);
                mText4.Attachment = AttachmentPoint.MiddleCenter;
            }

            // Circle markers are drawn only when num7 is nonzero. In an offset layout with num7
            // zero they are built but never drawn.
            if (num7 != 0)
            {
                if (IsDrawFirst)
                {
                    if (!string.IsNullOrEmpty(LayerName))
                    {
                        circle.Layer = LayerName;
                    }

                    circle.ColorIndex = IneColor;
                    wd.Geometry.Draw(circle);
                }

                if (IsDrawLast)
                {
                    if (!string.IsNullOrEmpty(LayerName))
                    {
                        circle1.Layer = LayerName;
                    }

                    circle1.ColorIndex = IneColor;
                    wd.Geometry.Draw(circle1);
                }
            }
            else if (!IsLeft && !IsRight)
            {
                // Arc layout only. The far marker's arcs and chords are drawn before the first
                // marker's, in the same order the Transaction overload appends them.
                if (IsDrawLast)
                {
                    if (!string.IsNullOrEmpty(LayerName))
                    {
                        arc3.Layer = LayerName;
                        arc4.Layer = LayerName;
                        line2.Layer = LayerName;
                        line3.Layer = LayerName;
                    }

                    arc3.ColorIndex = IneColor;
                    arc4.ColorIndex = IneColor;
                    line2.ColorIndex = IneColor;
                    line3.ColorIndex = IneColor;
                    wd.Geometry.Draw(arc3);
                    wd.Geometry.Draw(arc4);
                    wd.Geometry.Draw(line2);
                    wd.Geometry.Draw(line3);
                }

                if (IsDrawFirst)
                {
                    if (!string.IsNullOrEmpty(LayerName))
                    {
                        arc.Layer = LayerName;
                        arc2.Layer = LayerName;
                        line.Layer = LayerName;
                        line1.Layer = LayerName;
                    }

                    arc.ColorIndex = IneColor;
                    arc2.ColorIndex = IneColor;
                    line.ColorIndex = IneColor;
                    line1.ColorIndex = IneColor;
                    wd.Geometry.Draw(arc);
                    wd.Geometry.Draw(arc2);
                    wd.Geometry.Draw(line);
                    wd.Geometry.Draw(line1);
                }
            }

            // Every lineBs slot is drawn, so each layout has to fill all five.
            for (int i = 0; i < 5; i++)
            {
                if (!string.IsNullOrEmpty(LayerName))
                {
                    lineBs[i].Layer = LayerName;
                }

                lineBs[i].ColorIndex = IneColor;
                wd.Geometry.Draw(lineBs[i]);
            }

            // Vertical ShowString[2] label at Position, present only when IsDrawFirst is set.
            if (IsDrawFirst)
            {
                if (!string.IsNullOrEmpty(LayerName))
                {
                    mText3.Layer = LayerName;
                }

                mText3.ColorIndex = IneColor;
                wd.Geometry.Draw(mText3);
            }

            if (!string.IsNullOrEmpty(LayerName))
            {
                mText.Layer = LayerName;
                mText2.Layer = LayerName;
            }

            mText.ColorIndex = IneColor;
            mText2.ColorIndex = IneColor;
            // The two span labels are drawn on every path, after the path segments and the end
            // markers.
            wd.Geometry.Draw(mText);
            wd.Geometry.Draw(mText2);
            if (IsDrawLast)
            {
                if (!string.IsNullOrEmpty(LayerName))
                {
                    mText4.Layer = LayerName;
                }

                mText4.ColorIndex = IneColor;
                wd.Geometry.Draw(mText4);
            }
        }
    }
}
