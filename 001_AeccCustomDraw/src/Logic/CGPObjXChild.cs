/*
 * Builds a leader-and-label annotation of two text strings and a small set of lines around
 * Position, either as database entities or as transient viewport graphics. Callers set the public
 * fields first, then call one of the two Create overloads; both compute the same geometry from the
 * text width and Length. The text width comes from CADCommon.FromAcDbTextStyleAndExtents, and it
 * decides between two layouts. In the first layout the lines fan out horizontally from Position.
 * In the second, the text no longer fits along Length, so a vertical stem is raised from the
 * midpoint of the horizontal line. LayerName and IneColor are applied to every line and text
 * produced.
 */
using System;

using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Geometry;
using AeccCustomDraw.Common;

namespace AeccCustomDraw.Logic
{
    /// <summary>
    /// 竖切引线，长度表示竖线距离
    /// </summary>
    class CGPObjXChild
    {
        /// <summary>
        /// 基本参数
        /// </summary>
        private const string StyleNameStandard = "STANDARD";
        /// <summary>
        /// 基本参数
        /// </summary>
        private const string StyleSizeStandard = "1000.000";

        /// <summary>
        /// 坐标
        /// </summary>
        public Point3d Position;
        /// <summary>
        /// 长度
        /// </summary>
        public double Length;
        /// <summary>
        /// 半径
        /// </summary>
        public double Radius;
        /// <summary>
        /// 文字高度
        /// </summary>
        public double TextHeight;
        /// <summary>
        /// 显示字符串
        /// </summary>
        public string[] ShowString;
        /// <summary>
        /// 颜色
        /// </summary>
        public ushort IneColor;
        /// <summary>
        /// 块表记录
        /// </summary>
        public BlockTableRecord BlockTableRecord;
        /// <summary>
        /// 是否向上抬起
        /// </summary>
        public bool IsLiftUp;
        /// <summary>
        /// 层名
        /// </summary>
        public string LayerName;

        /// <summary>
        /// 构造函数
        /// </summary>
        public CGPObjXChild()
        {
            // Radius only feeds the layout test and the stem height in Create, so zero means no
            // extra lift.
            Radius = 0.0;
            // Four slots are allocated, but only the first two are filled here and only the first
            // two are read by Create.
            ShowString = new string[4];
            Length = 0.0;
            TextHeight = 0.0;
            ShowString[0] = string.Empty;
            ShowString[1] = string.Empty;
            // Colour index 256 is ByLayer in AutoCAD, so by default entities take their colour
            // from their layer.
            IneColor = 256;
            // True selects the upward variant in Create: text tilted to +15 degrees and, in the
            // raised layout, a stem that turns right rather than left.
            IsLiftUp = true;
            // Empty means Create leaves each entity's Layer untouched, because every assignment is
            // guarded by IsNullOrEmpty.
            LayerName = string.Empty;
        }

        /// <summary>
        /// 析构函数
        /// </summary>
        ~CGPObjXChild(){}

        /// <summary>
        /// 创建实体
        /// </summary>
        /// <param name="acTrans">事务</param>
        public void Create(Transaction acTrans)
        {
            // Five lines are always built. The raised layout adds a sixth line separately, inside
            // its own branch.
            Line[] arrayLine = new Line[5];
            MText temMtext0 = null;
            MText temMtext1 = null;

            // Holds Length until point3DTemp is computed, then is reused for the text width.
            // Moving the reassignment above point3DTemp would shift the anchor.
            double midLength = Length;
            Vector3d zDirection = new Vector3d(0, 0, 1.0);
            
            double judgeTextSideLength = 0.0;
            double spaceDis = 1.0;
            int i = 0;

            // 计算文本的包围
            Extents2d textExtent = CADCommon.FromAcDbTextStyleAndExtents(StyleSizeStandard, TextHeight);

            bool isLevelUp = false;
            // xe is the text width reported by the style extents. It drives the tick height, the
            // spacing and the layout choice.
            double xe = textExtent.MaxPoint.X - textExtent.MinPoint.X;
            double ye = textExtent.MaxPoint.Y - textExtent.MinPoint.Y;

            // spaceDis is still 1.0 here, so the test is xe + 2 + Radius > Length. Example: xe=10,
            // Radius=2 gives 14. Length=15 keeps the flat layout, while Length=12 switches to the
            // raised one.
            if (xe + spaceDis * 2.0 + Radius - midLength > 0)
            {
                isLevelUp = true;
            }

            // 引线坐标
            double ps0 = 0.0, ps1 = 0.0, ps2 = 0.0;
            double pe0 = 0.0, pe1 = 0.0, pe2 = 0.0;


            Point3d positionLift = new Point3d();
            Point3d point3DTemp = new Point3d();

            Point3d dist = new Point3d();

            // Half the width times tan(15°), i.e. half the height gained over xe by text tilted 15
            // degrees. For xe=10 this is about 1.34.
            judgeTextSideLength = xe * Math.Tan(15.0 / 180 * Math.PI) / 2;
            // The anchor at the far end of Length, taken before midLength is overwritten with xe
            // on the next line.
            point3DTemp = new Point3d(Position.X + midLength, Position.Y, Position.Z);
            midLength = xe;
            // From here on spaceDis is half the text width, not the 1.0 used in the layout test.
            spaceDis = midLength / 2;
            // Flat layout: every line starts at (Position.X, Position.Y) with Z taken from
            // zDirection.Z, which is 1.0, and ends relative to the anchor at X+Length.
            if (false == isLevelUp)
            {
                //文字线
                dist = point3DTemp;
                ps0 = Position.X; ps1 = Position.Y; ps2 = zDirection.Z;
                pe0 = ps0 + spaceDis; pe1 = Position.Y; pe2 = zDirection.Z;
                // This first assignment is replaced two steps later by the downward/upward tick
                // endpoint.
                arrayLine[0] = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));

                positionLift = new Point3d(dist.X, dist.Y, dist.Z);
                pe0 = positionLift.X;
                if (IsLiftUp)
                {
                    pe1 = Position.Y - judgeTextSideLength;
                }
                else
                {
                    pe1 = Position.Y + judgeTextSideLength;
                }
                pe2 = zDirection.Z;
                // Ends at the anchor's X, offset by judgeTextSideLength opposite to the lift
                // direction. Example: X=0, Y=0, Length=15, xe=10 with IsLiftUp gives an end at
                // (15, -1.34).
                arrayLine[0] = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));

                positionLift = new Point3d(dist.X, dist.Y, dist.Z);
                pe0 = positionLift.X;
                if (IsLiftUp)
                {
                    pe1 = Position.Y + judgeTextSideLength;
                }
                else
                {
                    pe1 = Position.Y - judgeTextSideLength;
                }
                pe2 = zDirection.Z;
                arrayLine[1] = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));

                positionLift = new Point3d(dist.X, dist.Y, dist.Z);
                pe0 = positionLift.X + xe;
                if (IsLiftUp)
                {
                    pe1 = Position.Y + judgeTextSideLength;
                }
                else
                {
                    pe1 = Position.Y - judgeTextSideLength;
                }
                pe2 = zDirection.Z;
                // Reaches a full text width past the anchor at the lifted height, so it runs along
                // the tilted text.
                arrayLine[2] = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));
                positionLift = new Point3d(dist.X, dist.Y, dist.Z);
                pe0 = positionLift.X;
                pe1 = Position.Y;
                pe2 = zDirection.Z;
                // A straight horizontal segment from Position to the anchor.
                arrayLine[3] = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));
                positionLift = new Point3d(dist.X, dist.Y, dist.Z);
                pe0 = positionLift.X + spaceDis;
                pe1 = Position.Y;
                pe2 = zDirection.Z;
                // Extends half a text width past the anchor horizontally. In the example this is X
                // = 15 + 5 = 20.
                arrayLine[4] = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));

                temMtext0 = new MText();
                temMtext0.TextHeight = TextHeight;
                temMtext0.Contents = ShowString[0];

                // Both texts share the anchor. Their attachment points place one above and one
                // below the leader.
                temMtext0.Location = point3DTemp;

                // 15 degrees and 345 degrees (that is, -15) in radians match the slope used for
                // judgeTextSideLength.
                if (IsLiftUp)
                {
                    temMtext0.Rotation = 15.0 / 180 * Math.PI;
                }
                else
                {
                    temMtext0.Rotation = 345.0 / 180 * Math.PI;
                }
                // BottomCenter puts the first string's bottom edge on the anchor, so the string
                // sits over the line.
                temMtext0.Attachment = AttachmentPoint.BottomCenter;

                //文字2
                temMtext1 = new MText();
                temMtext1.TextHeight = TextHeight;
                temMtext1.Contents = ShowString[1];
                temMtext1.Location = point3DTemp;
                if (IsLiftUp)
                {
                    temMtext1.Rotation = 15.0 / 180 * Math.PI;
                }
                else
                {
                    temMtext1.Rotation = 345.0 / 180 * Math.PI;
                    // TopCenter is assigned to the second string only in the downward case of this
                    // layout.
                    temMtext1.Attachment = AttachmentPoint.TopCenter;
                }
            }
            else
            {
                Line line = null;
                // Keeps Position as the location for the second text in the raised layout.
                Point3d point3DM = Position;
                ps0 = Position.X; pe0 = Position.X + Length;
                ps1 = Position.Y; pe1 = Position.Y;
                ps2 = Position.Z; pe2 = Position.Z;

                //文字线
                arrayLine[0] = new Line(new Point3d(ps0, ps1, ps2),
                                        new Point3d(pe0, pe1, pe2));

                // In this layout the first text is anchored at Position itself, not at the end of
                // Length.
                point3DTemp = new Point3d(ps0, ps1, ps2);

                ps0 = (ps0 + pe0) / 2;
                pe0 = ps0;
                // Stem top is Position.Y + judgeTextSideLength + Radius/2. With j≈1.34 and
                // Radius=2 this is Y+2.34.
                pe1 = Position.Y + judgeTextSideLength + Radius / 2;
                arrayLine[1] = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));

                if (true == IsLiftUp)
                {
                    // From here every line starts at the stem top (ps1 is now the top). Here the
                    // stem turns one unit to the right.
                    ps1 = pe1; pe0 = pe0 + 1;
                    arrayLine[2] = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));

                    dist = new Point3d(pe0, pe1, pe2);
                    // Drops by judgeTextSideLength from the previous end, giving a short sloped
                    // tick.
                    pe1 = pe1 - judgeTextSideLength;
                    arrayLine[3] = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));

                    dist = new Point3d(pe0, pe1, pe2);
                    pe0 = pe0 + xe;
                    // Goes a text width further right and rises judgeTextSideLength above the stem
                    // top, matching the 15 degree text slope.
                    pe1 = Position.Y + judgeTextSideLength + Radius / 2 + judgeTextSideLength;

                    arrayLine[4] = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));

                    dist = new Point3d(pe0, pe1, pe2);
                    pe1 = pe1 - judgeTextSideLength;
                    // The sixth line runs from the stem top back down to the stem-top height at
                    // the far X, so it is horizontal.
                    line = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));
                    if (!string.IsNullOrEmpty(LayerName))
                    {
                        line.Layer = LayerName;
                    }
                    line.ColorIndex = IneColor;

                    // The entity must be appended to its owner record before the transaction
                    // registers it. BlockTableRecord must therefore be set and open for write.
                    BlockTableRecord.AppendEntity(line);
                    acTrans.AddNewlyCreatedDBObject(line, true);
                }
                else
                {
                    // The downward case mirrors the upward one, turning left: X decreases by 1,
                    // then by xe.
                    ps1 = pe1; pe0 = pe0 - 1;
                    arrayLine[2] = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));

                    dist = new Point3d(pe0, pe1, pe2);
                    pe1 = pe1 - judgeTextSideLength;
                    arrayLine[3] = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));

                    dist = new Point3d(pe0, pe1, pe2);
                    pe0 = pe0 - xe;
                    pe1 = Position.Y + judgeTextSideLength + Radius / 2 + judgeTextSideLength;

                    arrayLine[4] = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));
                    dist = new Point3d(pe0, pe1, pe2);
                    pe1 = pe1 - judgeTextSideLength;
                    line = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));
                    if (!string.IsNullOrEmpty(LayerName))
                    {
                        line.Layer = LayerName;
                    }
                    line.ColorIndex = IneColor;
                    BlockTableRecord.AppendEntity(line);
                    acTrans.AddNewlyCreatedDBObject(line, true);
                }

                // Both texts use the same content, height and tilt rules as in the flat layout.
                temMtext0 = new MText();
                temMtext0.TextHeight = TextHeight;
                temMtext0.Contents = ShowString[0];
                temMtext0.Location = point3DTemp;

                if (IsLiftUp)
                {
                    temMtext0.Rotation = 15.0 / 180 * Math.PI;
                }
                else
                {
                    temMtext0.Rotation = 345.0 / 180 * Math.PI;
                }
                temMtext0.Attachment = AttachmentPoint.BottomCenter;

                //文字2
                temMtext1 = new MText();
                temMtext1.TextHeight = TextHeight;
                temMtext1.Contents = ShowString[1];

                temMtext1.Location = point3DM;
                if (IsLiftUp)
                {
                    temMtext1.Rotation = 15.0 / 180 * Math.PI;
                }
                else
                {
                    temMtext1.Rotation = 345.0 / 180 * Math.PI;
                }
                temMtext1.Attachment = AttachmentPoint.TopCenter;
            }
            // Shared tail for both layouts: all five array slots are filled in either branch
            // before this loop.
            for (i = 0; i < 5; i++)
            {
                if (!string.IsNullOrEmpty(LayerName))
                {
                    arrayLine[i].Layer = LayerName;
                }
                arrayLine[i].ColorIndex = IneColor;
                // Append-then-register order is required for each line, the same as for the sixth
                // line.
                BlockTableRecord.AppendEntity(arrayLine[i]);
                acTrans.AddNewlyCreatedDBObject(arrayLine[i], true);
            }
            // Layer is set on both texts only when a name was given; the colour is always applied.
            if (!string.IsNullOrEmpty(LayerName))
            {
                temMtext0.Layer = LayerName;
                temMtext1.Layer = LayerName;
            }
            temMtext0.ColorIndex = IneColor;
            temMtext1.ColorIndex = IneColor;
            BlockTableRecord.AppendEntity(temMtext0);
            BlockTableRecord.AppendEntity(temMtext1);
            // Committing or aborting acTrans is left to the caller; this method only registers the
            // new objects.
            acTrans.AddNewlyCreatedDBObject(temMtext0, true);
            acTrans.AddNewlyCreatedDBObject(temMtext1, true);
        }


        /// <summary>
        /// 生成实体
        /// </summary>
        /// <param name="wd">页面显示</param>
        public void Create(WorldDraw wd)
        {
            // Same geometry as the transaction overload. Here entities are only drawn through
            // WorldDraw and never added to a database, so no BlockTableRecord is needed.
            Line[] arrayLine = new Line[5];
            MText acDbMText0 = null;
            MText acDbMText1 = null;

            double midLength = Length;

            double judgeTextSideLength = 0.0;
            Vector3d zDirection = new Vector3d(0, 0, 1.0);
            double spaceDis = 1.0;

            // 计算文本的包围
            Extents2d textExtent = CADCommon.FromAcDbTextStyleAndExtents(StyleSizeStandard, TextHeight);

            bool isLevelUp = false;
            double xe = textExtent.MaxPoint.X - textExtent.MinPoint.X;
            double ye = textExtent.MaxPoint.Y - textExtent.MinPoint.Y;

            // Same layout test as the transaction overload, evaluated with spaceDis still at 1.0.
            if (xe + spaceDis * 2.0 + Radius - midLength > 0)
            {
                isLevelUp = true;
            }

            // 引线坐标
            double ps0 = 0.0, ps1 = 0.0, ps2 = 0.0;
            double pe0 = 0.0, pe1 = 0.0, pe2 = 0.0;

            Point3d point3DTemp = new Point3d();
            Point3d positionLift = new Point3d();
            Point3d dist = new Point3d();
            int i = 0;

            // Tick height from the text width, computed before midLength and spaceDis are reused.
            judgeTextSideLength = xe * Math.Tan(15.0 / 180 * Math.PI) / 2;
            point3DTemp = new Point3d(Position.X + midLength, Position.Y, Position.Z);
            midLength = xe;
            spaceDis = midLength / 2;
            // Flat layout, built point for point as in the transaction overload, all lines
            // starting at Position.
            if (false == isLevelUp)
            {
                dist = point3DTemp;
                ps0 = Position.X; ps1 = Position.Y; ps2 = zDirection.Z;
                pe0 = ps0 + spaceDis; pe1 = Position.Y; pe2 = zDirection.Z;
                arrayLine[0] = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));

                positionLift = new Point3d(dist.X, dist.Y, dist.Z);
                pe0 = positionLift.X;
                if (IsLiftUp)
                {
                    pe1 = Position.Y - judgeTextSideLength;
                }
                else
                {
                    pe1 = Position.Y + judgeTextSideLength;
                }
                pe2 = zDirection.Z;
                arrayLine[0] = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));

                positionLift = new Point3d(dist.X, dist.Y, dist.Z);
                pe0 = positionLift.X;
                if (IsLiftUp)
                {
                    pe1 = Position.Y + judgeTextSideLength;
                }
                else
                {
                    pe1 = Position.Y - judgeTextSideLength;
                }
                pe2 = zDirection.Z;
                arrayLine[1] = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));

                positionLift = new Point3d(dist.X, dist.Y, dist.Z);
                pe0 = positionLift.X + xe;
                if (IsLiftUp)
                {
                    pe1 = Position.Y + judgeTextSideLength;
                }
                else
                {
                    pe1 = Position.Y - judgeTextSideLength;
                }
                pe2 = zDirection.Z;
                arrayLine[2] = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));
                positionLift = new Point3d(dist.X, dist.Y, dist.Z);
                pe0 = positionLift.X;
                pe1 = Position.Y;
                pe2 = zDirection.Z;
                arrayLine[3] = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));
                positionLift = new Point3d(dist.X, dist.Y, dist.Z);
                pe0 = positionLift.X + spaceDis;
                pe1 = Position.Y;
                pe2 = zDirection.Z;
                // The half-width extension past the anchor at Position.Y.
                arrayLine[4] = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));

                acDbMText0 = new MText();
                acDbMText0.TextHeight = TextHeight;
                acDbMText0.Contents = ShowString[0];

                acDbMText0.Location = point3DTemp;

                if (IsLiftUp)
                {
                    acDbMText0.Rotation = 15.0 / 180 * Math.PI;
                }
                else
                {
                    acDbMText0.Rotation = 345.0 / 180 * Math.PI;
                }
                acDbMText0.Attachment = AttachmentPoint.BottomCenter;

                //文字2
                acDbMText1 = new MText();
                acDbMText1.TextHeight = TextHeight;
                acDbMText1.Contents = ShowString[1];

                // Both texts again share the end-of-Length anchor.
                acDbMText1.Location = point3DTemp;
                if (IsLiftUp)
                {
                    acDbMText1.Rotation = 15.0 / 180 * Math.PI;
                }
                else
                {
                    acDbMText1.Rotation = 345.0 / 180 * Math.PI;
                    acDbMText1.Attachment = AttachmentPoint.TopCenter;
                }
            }
            else
            {
                // Raised layout: a horizontal base line, a stem at its midpoint and a bent leader
                // from the stem top.
                Line line = null;
                Point3d pointM = Position;
                ps0 = Position.X; pe0 = Position.X + Length;
                ps1 = Position.Y; pe1 = Position.Y;
                ps2 = Position.Z; pe2 = Position.Z;
                arrayLine[0] = new Line(new Point3d(ps0, ps1, ps2),
                                        new Point3d(pe0, pe1, pe2));

                point3DTemp = new Point3d(ps0, ps1, ps2);

                ps0 = (ps0 + pe0) / 2;
                pe0 = ps0;
                pe1 = Position.Y + judgeTextSideLength + Radius / 2;
                arrayLine[1] = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));

                // The upward case bends right by 1 and then by xe. The else branch bends left by
                // the same amounts.
                if (true == IsLiftUp)
                {
                    ps1 = pe1; pe0 = pe0 + 1;
                    arrayLine[2] = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));

                    positionLift = new Point3d(pe0, pe1, pe2);
                    pe1 = pe1 - judgeTextSideLength;
                    arrayLine[3] = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));

                    positionLift = new Point3d(pe0, pe1, pe2);
                    pe0 = pe0 + xe;
                    pe1 = Position.Y + judgeTextSideLength + Radius / 2 + judgeTextSideLength;

                    arrayLine[4] = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));

                    positionLift = new Point3d(pe0, pe1, pe2);
                    pe1 = pe1 - judgeTextSideLength;
                    line = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));
                    if (!string.IsNullOrEmpty(LayerName))
                    {
                        line.Layer = LayerName;
                    }
                    line.ColorIndex = IneColor;
                    // The sixth line is drawn right away inside the branch, before the five array
                    // lines and the texts.
                    wd.Geometry.Draw(line);
                }
                else
                {
                    // Leftward mirror of the upward bend, starting from the stem top.
                    ps1 = pe1; pe0 = pe0 - 1;
                    arrayLine[2] = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));

                    positionLift = new Point3d(pe0, pe1, pe2);
                    pe1 = pe1 - judgeTextSideLength;
                    arrayLine[3] = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));

                    positionLift = new Point3d(pe0, pe1, pe2);
                    pe0 = pe0 - xe;
                    pe1 = Position.Y + judgeTextSideLength + Radius / 2 + judgeTextSideLength;

                    arrayLine[4] = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));

                    positionLift = new Point3d(pe0, pe1, pe2);
                    pe1 = pe1 - judgeTextSideLength;
                    line = new Line(new Point3d(ps0, ps1, ps2), new Point3d(pe0, pe1, pe2));
                    if (!string.IsNullOrEmpty(LayerName))
                    {
                        line.Layer = LayerName;
                    }
                    line.ColorIndex = IneColor;
                    wd.Geometry.Draw(line);
                }

                acDbMText0 = new MText();
                acDbMText0.TextHeight = TextHeight;
                acDbMText0.Contents = ShowString[0];
                // Position is the base of the first text in this layout.
                acDbMText0.Location = point3DTemp;

                if (IsLiftUp)
                {
                    acDbMText0.Rotation = 15.0 / 180 * Math.PI;
                }
                else
                {
                    acDbMText0.Rotation = 345.0 / 180 * Math.PI;
                }
                acDbMText0.Attachment = AttachmentPoint.BottomCenter;

                //文字2
                acDbMText1 = new MText();
                acDbMText1.TextHeight = TextHeight;
                acDbMText1.Contents = ShowString[1];

                acDbMText1.Location = pointM;
                if (IsLiftUp)
                {
                    acDbMText1.Rotation = 15.0 / 180 * Math.PI;
                }
                else
                {
                    acDbMText1.Rotation = 345.0 / 180 * Math.PI;
                }
                acDbMText1.Attachment = AttachmentPoint.TopCenter;
            }
           // Each of the five array lines gets the optional layer and the colour, then is drawn.
           for (i = 0; i < 5; i++)
            {
                if (!string.IsNullOrEmpty(LayerName))
                {
                    arrayLine[i].Layer = LayerName;
                }
                arrayLine[i].ColorIndex = IneColor;
                wd.Geometry.Draw(arrayLine[i]);
            }
            if (!string.IsNullOrEmpty(LayerName))
            {
                acDbMText0.Layer = LayerName;
                acDbMText1.Layer = LayerName;
            }
            acDbMText0.ColorIndex = IneColor;
            acDbMText1.ColorIndex = IneColor;
            // Both texts are drawn last, after all lines.
            wd.Geometry.Draw(acDbMText0);
            wd.Geometry.Draw(acDbMText1);
        }
    }
}
