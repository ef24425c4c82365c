/*
 * Describes one annotation symbol through public fields and draws it with an AutoCAD WorldDraw as
 * circles, arcs, lines and MText that are built in memory and never added to a database. Callers
 * fill the fields first (position, sizes, text height, strings, layer, colour and DrawType) and
 * then call Create. Create dispatches on DrawType to one of three private builders. Type 0 is a
 * circle with centred text, type 1 is a circle cut by two vertical chords with sideways text, and
 * type 2 is a horizontal symbol with a 15-degree sloped segment that carries one label above and
 * one below. Every builder assigns LayerName only when it is non-empty, always applies IneColor,
 * and passes each entity to wd.Geometry.Draw.
 */
using System;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using AeccCustomDraw.Common;
namespace AeccCustomDraw.Logic
{
    /// <summary>
    /// Holds plain mutable fields with no validation; Create reads them at draw time, so a changed
    /// field takes effect at the next draw.
    /// </summary>
    public class CGPObjEx
    {
        #region 构件字符信息定义

        private const string StyleNameStandard = "STANDARD";
        private const string StyleSizeStandard = "1000.000";
        #endregion
        #region 定义类属性

        /// <summary>
        /// Type 0 uses this as the circle radius, but type 1 treats it as a diameter because its
        /// arcs use Radius / 2; in the wide-text layout of type 2, half of it adds to the marker's
        /// height.
        /// </summary>
        public double Radius;
        /// <summary>
        /// In type 1 this is the distance from the centre to each vertical chord, and it must not
        /// exceed Radius / 2 or Acos and Sqrt yield NaN; in type 2 it is the total horizontal span
        /// of the symbol.
        /// </summary>
        public double Length;
        /// <summary>
        /// Sets the height of every MText, and type 2 also measures its sample text at this height,
        /// so it fixes the width of that slope.
        /// </summary>
        public double TextHeight;
        /// <summary>
        /// When false, type 2 mirrors the slope so it falls, and the labels turn to 345 degrees.
        /// </summary>
        public bool IsLiftUp;                 //符号起点位置标注向上
        /// <summary>
        /// Indexes 0 and 1 supply the two type-2 labels; index 2 supplies the text of types 0 and
        /// 1.
        /// </summary>
        public string[] ShowString;           //符号上下及中部分别显示的字符

        //Point3d方法不会改变调用该方法的实例，只会用原始数据初始化一个新实例并返回。
        public Point3d Position;
        public Point3d Position1;
        /// <summary>
        /// Only 0, 1 and 2 produce any output in Create.
        /// </summary>
        public long DrawType;                 //绘制符号的类型标志号
        /// <summary>
        /// AutoCAD colour index applied to every drawn entity; the default of 256 means ByLayer.
        /// </summary>
        public ushort IneColor;
        /// <summary>
        /// When empty, each entity keeps its default layer instead of being assigned one.
        /// </summary>
        public string LayerName;
        /// <summary>
        /// Fills all four ShowString slots with empty strings so the builders never read null from
        /// a fresh array; also sets IsLiftUp to true and the colour to ByLayer.
        /// </summary>
        public CGPObjEx()
        {
            Radius = 0.0;
            Length = 0.0;
            TextHeight = 0.0;
            IsLiftUp = true;
            ShowString = new string[4];
            ShowString[0] = string.Empty;
            ShowString[1] = string.Empty;
            ShowString[2] = string.Empty;
            ShowString[3] = string.Empty;
            LayerName = string.Empty;
            IneColor = 256;
            DrawType = 0L;
            Position = new Point3d();
            Position1 = new Point3d();
        }

        #endregion
        #region 绘制图元函数

        /// <summary>
        /// 绘制曲线（圆弧和直线组成的图元）
        /// </summary>
        /// <param name="wd">传入的绘制用的WorldDraw类</param>
        public void Create(WorldDraw wd)
        {
            // World Z axis, used as the circle normal in type 0; type 1 uses its Z component as
            // the Z of its chord endpoints.
            Vector3d vNormal = new Vector3d(0.0, 0.0, 1.0);
            // Each branch returns after drawing, so a call produces one symbol form; any value
            // other than 0, 1 or 2 falls through and draws nothing.
            if (DrawType == 0L)
            {
                CreateDrawTypeIs0(wd, vNormal);
                return;
            }
            if (DrawType == 1L)
            {
                CreateDrawTypeIs1(wd, vNormal);
                return;
            }
            if (DrawType == 2L)
            {
                CreateDrawTypeIs2(wd, vNormal);
            }
        }

        /// <summary>
        /// Draws a circle of Radius around Position with ShowString[2] centred on the same point; a
        /// rotation of pi turns the text upside down.
        /// </summary>
        private void CreateDrawTypeIs0(WorldDraw wd, Vector3d vNormal)
        {
            using Circle circle = new Circle(Position, vNormal, Radius);
            using MText mtext = new MText();
            if (!string.IsNullOrEmpty(LayerName))
            {
                circle.Layer = LayerName;
                mtext.Layer = LayerName;
            }
            circle.ColorIndex = IneColor;
            mtext.ColorIndex = IneColor;
            mtext.TextHeight = TextHeight;
            mtext.Contents = ShowString[2];
            mtext.Location = Position;
            mtext.Rotation = 3.141592653589793;
            mtext.Attachment = AttachmentPoint.MiddleCenter;
            wd.Geometry.Draw(circle);
            wd.Geometry.Draw(mtext);
        }

        /// <summary>
        /// Draws ShowString[2] at Position turned a quarter turn, then a circle of diameter Radius
        /// whose left and right sides are replaced by vertical chords at X ± Length.
        /// </summary>
        private void CreateDrawTypeIs1(WorldDraw wd, Vector3d vNormal)
        {
            using MText mtext = new MText();
            if (!string.IsNullOrEmpty(LayerName))
            {
                mtext.Layer = LayerName;
            }
            mtext.ColorIndex = IneColor;
            mtext.TextHeight = TextHeight;
            mtext.Contents = ShowString[2];
            mtext.Location = Position;
            mtext.Rotation = Math.PI / 2;
            mtext.Attachment = AttachmentPoint.MiddleCenter;
            wd.Geometry.Draw(mtext);
            using Arc arc = new Arc(Position, Radius / 2.0, Math.Acos(2.0 * Length / Radius), Math.PI - Math.Acos(2.0 * Length / Radius));
            using Arc arc2 = new Arc(Position, Radius / 2.0, Math.PI + Math.Acos(2.0 * Length / Radius), Math.PI * 2.0 - Math.Acos(2.0 * Length / Radius));
            using Line line = new Line(new Point3d(Position.X + Length, Position.Y + Math.Sqrt(Radius * Radius / 4.0 - Length * Length), vNormal.Z) , new Point3d(Position.X + Length, Position.Y - Math.Sqrt(Radius * Radius / 4.0 - Length * Length), vNormal.Z));
            using Line line2 = new Line(new Point3d(Position.X - Length, Position.Y + Math.Sqrt(Radius * Radius / 4.0 - Length * Length), vNormal.Z), new Point3d(Position.X - Length, Position.Y - Math.Sqrt(Radius * Radius / 4.0 - Length * Length), vNormal.Z));
            // The arcs and chords built above meet exactly: the arc ends satisfy cos(angle) =
            // 2·Length / Radius, and the chords run to y = ±sqrt(Radius²/4 − Length²). For
            // example, Radius 10 and Length 3 give acos(0.6) ≈ 0.927, so the top arc spans 0.927
            // to 2.214 radians, the bottom arc 4.069 to 5.356, and the chord ends lie at (±3, ±4).
            if (!string.IsNullOrEmpty(LayerName))
            {
                arc.Layer = LayerName;
                arc2.Layer = LayerName;
                line.Layer = LayerName;
                line2.Layer = LayerName;
            }
            arc.ColorIndex = IneColor;
            arc2.ColorIndex = IneColor;
            line.ColorIndex = IneColor;
            line2.ColorIndex = IneColor;
            wd.Geometry.Draw(arc);
            wd.Geometry.Draw(arc2);
            wd.Geometry.Draw(line);
            wd.Geometry.Draw(line2);
        }

        /// <summary>
        /// Draws a horizontal symbol spanning Length with a segment sloped at 15 degrees, labelled
        /// with ShowString[0] above the slope and ShowString[1] below. It picks one of two layouts
        /// depending on whether the measured label width fits within Length.
        /// </summary>
        private void CreateDrawTypeIs2(WorldDraw wd, Vector3d vNormal)
        {
            // Holds the five lines of either layout; both paths fill every slot before the drawing
            // loop runs.
            Line[] array = new Line[5];
            double num = Length;
            double num2 = 0.0;
            // Starts as the 1-unit side margin used in the fit test; the inline layout then
            // replaces it with the real length of each flat.
            double num3 = 1.0;
            double num4 = 0.0;
            double num5 = 0.0;
            double num6 = 0.0;
            double num7 = 0.0;
            double num8 = 0.0;
            double num9 = 0.0;

            // The width (num10) and height (num11) of the literal "1000.000" at TextHeight, not of
            // the ShowString contents, size the slope and the label offsets.
            Extents2d extents2d = CADCommon.FromAcDbTextStyleAndExtents("1000.000", TextHeight);
            double num10 = extents2d.MaxPoint.X - extents2d.MinPoint.X;
            double num11 = extents2d.MaxPoint.Y - extents2d.MinPoint.Y;
            bool flag = false;
            // The text is too wide when its width plus a 1-unit margin on each side exceeds
            // Length. For example, Length 10 with width 6 gives 6 + 2 − 10 = −2, which keeps the
            // inline layout, while width 9 gives 1 and switches to the raised layout.
            if (num10 + 2.0 * num3 - num > 0.0)
            {
                flag = true;
            }

            // 0.2617993877991494 is pi / 12, which is 15 degrees. num2 is half the rise of a
            // 15-degree slope across the text width, so the slope climbs 2·num2 over num10; width
            // 6 gives num2 ≈ 0.804.
            num2 = num10 * Math.Tan(0.2617993877991494) / 2.0;

            if (!flag)
            {
                // Side length chosen so the two flats plus the slope width add up exactly to
                // Length, e.g. (10 − 6) / 2 = 2.
                num3 = (num - num10) / 2.0;
                Point3d point3d = new Point3d(Position.X, Position.Y, Position.Z);
                double num12 = point3d.X + num3;
                double num13 = point3d.Y;
                double z = point3d.Z;
                array[0] = new Line(point3d, new Point3d(num12, num13, z));

                point3d = new Point3d(num12, num13, z);
                num12 = point3d.X;
                // The step drops by num2 before a rising slope, or climbs before a falling one, so
                // the slope is centred vertically on Position.Y.
                if (IsLiftUp)
                {
                    num13 = Position.Y - num2;
                }
                else
                {
                    num13 = Position.Y + num2;
                }
                array[1] = new Line(point3d, new Point3d(num12, num13, z));

                point3d = new Point3d(num12, num13, z);
                // The slope ends num10 further right and num2 on the opposite side of Position.Y
                // from where it starts.
                num12 = point3d.X + num10;
                if (IsLiftUp)
                {
                    num13 = Position.Y + num2;
                }
                else
                {
                    num13 = Position.Y - num2;
                }
                array[2] = new Line(point3d, new Point3d(num12, num13, z));

                using MText mtext = new MText();
                mtext.TextHeight = TextHeight;
                mtext.Contents = ShowString[0];
                if (IsLiftUp)
                {
                    // tan / sqrt(1 + tan²) equals sin 15° and 1 / sqrt(1 + tan²) equals cos 15°,
                    // so the anchor moves num11 / 3 along the slope's normal from its midpoint,
                    // onto the upper side.
                    num7 = point3d.X + num10 / 2.0 - (num11 / 3.0) * Math.Tan(0.2617993877991494) / Math.Sqrt(1 + Math.Tan(0.2617993877991494) * Math.Tan(0.2617993877991494));
                }
                else
                {
                    num7 = point3d.X + num10 / 2.0 + (num11 / 3.0) * Math.Tan(0.2617993877991494) / Math.Sqrt(1 + Math.Tan(0.2617993877991494) * Math.Tan(0.2617993877991494));
                }
                // The slope's midpoint Y is Position.Y, because its endpoints are symmetric about
                // that line.
                num8 = (point3d.Y + num13) / 2.0 + (num11 / 3.0) / Math.Sqrt(1 + Math.Tan(0.2617993877991494) * Math.Tan(0.2617993877991494));
                num9 = point3d.Z;
                mtext.Location = new Point3d(num7, num8, num9);
                if (IsLiftUp)
                {
                    mtext.Rotation = 0.2617993877991494;
                }
                else
                {
                    // 6.021385919380437 equals 2·pi − pi/12, i.e. −15 degrees, which matches the
                    // falling slope.
                    mtext.Rotation = 6.021385919380437;
                }
                // BottomCenter places the first label's text above its anchor; TopCenter on the
                // second label places that text below its anchor. The second anchor sits on the
                // other side of the slope, so both offsets change sign.
                mtext.Attachment = AttachmentPoint.BottomCenter;


                using MText mtext2 = new MText();
                mtext2.TextHeight = TextHeight;
                mtext2.Contents = ShowString[1];
                if (IsLiftUp)
                {
                    // Mirrors the first label's offset, moving this anchor num11 / 3 onto the
                    // lower side of the slope.
                    num7 = point3d.X + num10 / 2.0 + (num11 / 3.0) * Math.Tan(0.2617993877991494) / Math.Sqrt(1 + Math.Tan(0.2617993877991494) * Math.Tan(0.2617993877991494));
                }
                else
                {
                    num7 = point3d.X + num10 / 2.0 - (num11 / 3.0) * Math.Tan(0.2617993877991494) / Math.Sqrt(1 + Math.Tan(0.2617993877991494) * Math.Tan(0.2617993877991494));
                }
                num8 = (point3d.Y + num13) / 2.0 - (num11 / 3.0) / Math.Sqrt(1 + Math.Tan(0.2617993877991494) * Math.Tan(0.2617993877991494));
                num9 = point3d.Z;
                mtext2.Location = new Point3d(num7, num8, num9);
                if (IsLiftUp)
                {
                    mtext2.Rotation = 0.2617993877991494;
                }
                else
                {
                    mtext2.Rotation = 6.021385919380437;
                }
                mtext2.Attachment = AttachmentPoint.TopCenter;


                point3d = new Point3d(num12, num13, z);
                num12 = point3d.X;
                num13 = Position.Y;
                // Steps from the slope end back to Position.Y; the right flat of length num3 then
                // ends the symbol at Position.X + Length.
                array[3] = new Line(point3d, new Point3d(num12, num13, z));

                point3d = new Point3d(num12, num13, z);
                num12 = point3d.X + num3;
                num13 = Position.Y;
                array[4] = new Line(point3d, new Point3d(num12, num13, z));

                if (!string.IsNullOrEmpty(LayerName))
                {
                    mtext.Layer = LayerName;
                    mtext2.Layer = LayerName;
                }
                mtext.ColorIndex = IneColor;
                mtext2.ColorIndex = IneColor;
                // Labels are drawn before the lines, and the return after the loop keeps the
                // raised layout from also running.
                wd.Geometry.Draw(mtext);
                wd.Geometry.Draw(mtext2);
                for (int i = 0; i < 5; i++)
                {
                    if (!string.IsNullOrEmpty(LayerName))
                    {
                        array[i].Layer = LayerName;
                    }
                    array[i].ColorIndex = IneColor;


                    wd.Geometry.Draw(array[i]);
                }
                return;
            }

            // Raised layout: a baseline runs the full Length from Position, and the sloped marker
            // is lifted num2 + Radius / 2 above it at Position.X.
            Point3d point3d2 = new Point3d(Position.X, Position.Y, Position.Z);
            Point3d point3d3 = new Point3d(Position.X, Position.Y, Position.Z);
            double num14 = Position.X + num;
            double num15 = Position.Y;
            double num16 = Position.Y;
            double num17 = Position.Z;
            double num18 = Position.Z;
            array[0] = new Line(point3d2, new Point3d(num14, num16, num18));

            point3d2 = new Point3d(point3d3.X, point3d3.Y, point3d3.Z);
            num4 = (point3d3.X + num14) / 2.0;
            // x keeps the post's X, which is the start of the 1-unit ledge and the reference for
            // both label anchors.
            double x = point3d2.X;

            num14 = point3d3.X;
            // Height of the vertical post; for example, num2 0.804 with Radius 4 puts its top
            // 2.804 above Position.Y.
            num16 = Position.Y + num2 + Radius / 2.0;
            array[1] = new Line(point3d3, new Point3d(num14, num16, num18));

            // Lift-up builds the marker to the right of the post; the other branch is its mirror
            // image built to the left.
            if (IsLiftUp)
            {
                num15 = num16;
                // A 1-unit ledge at the top of the post, followed by a drop of num2 to where the
                // slope starts.
                num14 += 1.0;
                array[2] = new Line(new Point3d(x, num15, num17), new Point3d(num14, num16, num18));
                point3d3 = new Point3d(num14, num16, num18);
                num16 -= num2;
                array[3] = new Line(point3d3, new Point3d(num14, num16, num18));
                point3d3 = new Point3d(num14, num16, num18);
                num14 += num10;
                // The slope ends num2 above the post top, so it rises 2·num2 over num10, as in the
                // inline layout.
                num16 = Position.Y + num2 + Radius / 2.0 + num2;
                // Each anchor is offset by num11 / 3 · sin 15° in both X and Y from the point
                // halfway between x and the slope end and halfway between the post top and the
                // slope's high end; ShowString[0] moves up-left and ShowString[1] down-right.
                num4 = (x + num14) / 2.0 - (num11 / 3.0) * Math.Tan(0.2617993877991494) / Math.Sqrt(1 + Math.Tan(0.2617993877991494) * Math.Tan(0.2617993877991494));
                num5 = (num15 + num16) / 2.0 + (num11 / 3.0) * Math.Tan(0.2617993877991494) / Math.Sqrt(1 + Math.Tan(0.2617993877991494) * Math.Tan(0.2617993877991494));
                num6 = Position.Z;

                num7 = (x + num14) / 2.0 + (num11 / 3.0) * Math.Tan(0.2617993877991494) / Math.Sqrt(1 + Math.Tan(0.2617993877991494) * Math.Tan(0.2617993877991494));
                num8 = (num15 + num16) / 2.0 - (num11 / 3.0) * Math.Tan(0.2617993877991494) / Math.Sqrt(1 + Math.Tan(0.2617993877991494) * Math.Tan(0.2617993877991494));
                num9 = Position.Z;

                array[4] = new Line(point3d3, new Point3d(num14, num16, num18));

                point3d3 = new Point3d(num14, num16, num18);
                // Final drop of num2 from the slope end back to the height of the post top; this
                // sixth line is drawn on its own because the array holds five.
                num16 -= num2;
                using Line line = new Line(point3d3, new Point3d(num14, num16, num18));
                if (!string.IsNullOrEmpty(LayerName))
                {
                    line.Layer = LayerName;
                }
                line.ColorIndex = IneColor;
                wd.Geometry.Draw(line);
            }
            else
            {
                num15 = num16;
                // Same steps as the lift-up branch with every X step negated, so the ledge and
                // slope extend to the left.
                num14 -= 1.0;
                array[2] = new Line(new Point3d(x, num15, num17), new Point3d(num14, num16, num18));
                point3d3 = new Point3d(num14, num16, num18);
                num16 -= num2;
                array[3] = new Line(point3d3, new Point3d(num14, num16, num18));
                point3d3 = new Point3d(num14, num16, num18);
                num14 -= num10;
                num16 = Position.Y + num2 + Radius / 2.0 + num2;
                // The X offsets are swapped relative to lift-up, so ShowString[0] moves up-right
                // and ShowString[1] down-left.
                num4 = (x + num14) / 2.0 + (num11 / 3.0) * Math.Tan(0.2617993877991494) / Math.Sqrt(1 + Math.Tan(0.2617993877991494) * Math.Tan(0.2617993877991494));
                num5 = (num15 + num16) / 2.0 + (num11 / 3.0) * Math.Tan(0.2617993877991494) / Math.Sqrt(1 + Math.Tan(0.2617993877991494) * Math.Tan(0.2617993877991494));
                num6 = Position.Z;

                num7 = (x + num14) / 2.0 - (num11 / 3.0) * Math.Tan(0.2617993877991494) / Math.Sqrt(1 + Math.Tan(0.2617993877991494) * Math.Tan(0.2617993877991494));
                num8 = (num15 + num16) / 2.0 - (num11 / 3.0) * Math.Tan(0.2617993877991494) / Math.Sqrt(1 + Math.Tan(0.2617993877991494) * Math.Tan(0.2617993877991494));
                num9 = Position.Z;

                array[4] = new Line(point3d3, new Point3d(num14, num16, num18));

                point3d3 = new Point3d(num14, num16, num18);
                num16 -= num2;
                using Line line2 = new Line(point3d3, new Point3d(num14, num16, num18));
                if (!string.IsNullOrEmpty(LayerName))
                {
                    line2.Layer = LayerName;
                }
                line2.ColorIndex = IneColor;
                wd.Geometry.Draw(line2);
            }
            using MText mtext3 = new MText();
            mtext3.TextHeight = TextHeight;
            mtext3.Contents = ShowString[0];
            mtext3.Location = new Point3d(num4, num5, num6);
            // Both labels take their rotation from GetMTextRotation, so they stay parallel to the
            // slope in either direction.
            mtext3.Rotation = GetMTextRotation();
            mtext3.Attachment = AttachmentPoint.BottomCenter;
            using MText mtext4 = new MText();
            mtext4.TextHeight = TextHeight;
            mtext4.Contents = ShowString[1];
            mtext4.Location = new Point3d(num7, num8, num9);
            mtext4.Rotation = GetMTextRotation();
            mtext4.Attachment = AttachmentPoint.TopCenter;
            if (!string.IsNullOrEmpty(LayerName))
            {
                mtext3.Layer = LayerName;
                mtext4.Layer = LayerName;
            }
            mtext3.ColorIndex = IneColor;
            mtext4.ColorIndex = IneColor;
            wd.Geometry.Draw(mtext3);
            wd.Geometry.Draw(mtext4);
            // Draws all five array lines after the labels, applying the same layer and colour
            // rule.
            for (int i2 = 0; i2 < 5; i2++)
            {
                if (!string.IsNullOrEmpty(LayerName))
                {
                    array[i2].Layer = LayerName;
                }
                array[i2].ColorIndex = IneColor;
                wd.Geometry.Draw(array[i2]);
            }
        }

        /// <summary>
        /// 获取MText的倾角
        /// </summary>
        private double GetMTextRotation()
        {
            double result = 0.0;
            // Gives pi/12 when IsLiftUp is true and 2·pi − pi/12 otherwise, the same angles the
            // inline layout assigns directly.
            if (IsLiftUp)
            {
                result = 0.2617993877991494;
            }
            else
            {
                result = 6.021385919380437;
            }
            return result;
        }
        #endregion
    }
}
