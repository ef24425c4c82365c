/*
 * Draws a circular marker through a WorldDraw. The marker has two concentric circles around
 * CircleCenterPoint, four guide lines across them, four radii of the inner circle, two
 * solid-filled opposite quarters of the inner circle, and up to seven labels placed between the
 * circles. Initialize sets the label strings and display defaults, and callers may then change the
 * public fields before calling Create. Create builds every entity from those fields at call time.
 * It appends the arcs and radii to BlockTableRecord, adds the hatches and their boundaries to
 * model space of the working database in two transactions, and passes each entity to the WorldDraw
 * geometry.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using System;
namespace AeccCustomDraw.Logic
{
    /// <summary>
    /// Holds public settings that Create reads each time it runs, so changing a field changes the
    /// next drawing.
    /// </summary>
    public class CGPObject
    {
        /// <summary>
        /// When non-empty, this layer is applied to every drawn entity; when empty, entities keep
        /// their default layer.
        /// </summary>
        public string LayerName = string.Empty;
        private const string ShowTextIntersectionHeight = "交点高";
        private const string ShowTextCurveRadius = "曲線半径";
        private const string ShowTextSlope = "勾配";
        private const string ShowTextStation = "測点";
        private const string ShowTextCurveLength = "曲線長";
        private const string ShowTextDefault = "";
        /// <summary>
        /// Radius of the outer circle; it also sets the reach of the guide lines and the outer edge
        /// of the label band.
        /// </summary>
        public double LargeRadius;
        /// <summary>
        /// Radius of the inner circle; it also sets the length of the four radii and the two filled
        /// quarters.
        /// </summary>
        public double SmallRadius;
        public double TextHeight;
        /// <summary>
        /// Picks the left diagonal: true puts it and its label in the lower-left quadrant, false in
        /// the upper-left.
        /// </summary>
        public bool Flag1;
        /// <summary>
        /// Picks the right diagonal: true puts it and its label in the upper-right quadrant, false
        /// in the lower-right.
        /// </summary>
        public bool Flag2;
        /// <summary>
        /// When true, Create builds and draws a seventh label next to the station label.
        /// </summary>
        public bool IsData;
        public ushort LineColor;
        public ushort CircleColor;
        public Point3d CircleCenterPoint;
        public BlockTableRecord BlockTableRecord;
        /// <summary>
        /// Label texts by slot; Create reads slots 0 to 5 always and slot 6 only when IsData is
        /// set.
        /// </summary>
        public string[] ShowString;
        public CGPObject()
        {
            Initialize();

        }
        public void Initialize()
        {
            // Slots 2 and 5 both hold the slope text. Create uses slot 5 for the right diagonal
            // label and slot 2 for the left one.
            ShowString = new string[7];
            ShowString[0] = ShowTextIntersectionHeight;
            ShowString[1] = ShowTextCurveRadius;
            ShowString[2] = ShowTextSlope;
            ShowString[3] = ShowTextStation;
            ShowString[4] = ShowTextCurveLength;
            ShowString[5] = ShowTextSlope;
            ShowString[6] = ShowTextDefault;
            LargeRadius = 0;
            SmallRadius = 0;
            // TextHeight also scales every label offset in Create, so it should be set before
            // drawing.
            TextHeight = 1;
            // Create applies these colors only when they are non-zero, so 0 keeps each entity's
            // own default color.
            LineColor = 256;
            CircleColor = 256;
            Flag1 = true;
            Flag2 = false;
            IsData = false;

            LayerName = string.Empty;
        }
        /// <summary>
        /// BlockTableRecord must be assigned before this runs, because the arcs and radii are
        /// appended to it. Entities are built and drawn in a fixed order: texts, circles, guide
        /// lines, radii, the two hatched quarters, then the extra label and the circles.
        /// </summary>
        public void Create(WorldDraw wd)
        {
            Vector3d normal = new Vector3d(0.0, 0.0, 1.0);
            // Slot 6 stays null unless IsData is true, and every later use of it is behind the
            // same check.
            MText[] textStrings = new MText[7];
            Circle[] circles = new Circle[2];
            Line[] extendedLine = new Line[4];
            for (int i = 0; i < 6; i++)
            {
                textStrings[i] = new MText();
            }
            if (IsData)
            {
                MText mTextButton = new MText();
                mTextButton.TextHeight = TextHeight;
                mTextButton.Width = 0;
                mTextButton.Attachment = AttachmentPoint.TopCenter;
                textStrings[6] = mTextButton;
            }             
            circles[0] = new Circle(CircleCenterPoint, normal, LargeRadius);
            circles[1] = new Circle(CircleCenterPoint, normal, SmallRadius);
            for (int i = 0; i < 6; i++)
            {
                textStrings[i].TextHeight = TextHeight;
                textStrings[i].Width = 0;
                textStrings[i].Attachment = AttachmentPoint.BottomCenter;
            }
            // The field is overwritten with the height read back from the first MText, and all
            // later offsets use that value.
            TextHeight = textStrings[0].TextHeight;
            double x = CircleCenterPoint.X - TextHeight / 3;
            // Labels on the vertical axis sit halfway between the two circles. For example, with
            // center (0,0), SmallRadius 2, LargeRadius 6 and TextHeight 1, this label lands at
            // (-1/3, 4).
            double y = (CircleCenterPoint.Y + SmallRadius + CircleCenterPoint.Y + LargeRadius) / 2;
            double z = CircleCenterPoint.Z;
            Point3d location = new Point3d(x, y, z);
            textStrings[0].Location = location;
            textStrings[0].Contents = ShowString[0];
            // A quarter-turn rotation makes the vertical-axis labels read along the vertical guide
            // line.
            textStrings[0].Rotation = Math.PI / 2;
            x = CircleCenterPoint.X - TextHeight / 3;
            // The station label mirrors the top label below the center, at y = -4 in the example
            // above.
            y = (CircleCenterPoint.Y - SmallRadius + CircleCenterPoint.Y - LargeRadius) / 2;
            z = CircleCenterPoint.Z;
            location = new Point3d(x, y, z);
            textStrings[3].Location = location;
            textStrings[3].Contents = ShowString[3];
            textStrings[3].Rotation = Math.PI / 2;
            if (IsData)
            {
                // The extra label reuses the station label's y and z and moves to the other side
                // of the vertical line, at x = +1/3 in the example.
                x = CircleCenterPoint.X + TextHeight / 3;
                textStrings[6].Location = new Point3d(x, y, z);
                textStrings[6].Contents = ShowString[6];
                textStrings[6].Rotation = Math.PI / 2;
            }

            // Labels on the horizontal axis sit halfway between the circles, TextHeight/3 above
            // the horizontal line.
            x = (CircleCenterPoint.X + SmallRadius + CircleCenterPoint.X + LargeRadius) / 2;
            y = CircleCenterPoint.Y + TextHeight / 3;
            z = CircleCenterPoint.Z;
            location = new Point3d(x, y, z);
            textStrings[1].Location = new Point3d(x, y, z);
            textStrings[1].Contents = ShowString[1];
            textStrings[1].Rotation = 0.0;
            x = (CircleCenterPoint.X - SmallRadius + CircleCenterPoint.X - LargeRadius) / 2;
            y = CircleCenterPoint.Y + TextHeight / 3;
            z = CircleCenterPoint.Z;
            location = new Point3d(x, y, z);
            textStrings[5].Location = new Point3d(x, y, z);
            // The left horizontal label takes slot 4, not slot 5, of ShowString.
            textStrings[5].Contents = ShowString[4];
            textStrings[5].Rotation = 0;

            if (Flag2)
            {
                // Diagonal points at 45 degrees lie at radius·√2/2 on each axis. The label sits
                // midway between the circles and is pushed √2·TextHeight/6 off the diagonal. In
                // the example, x = √2·2 + √2/6 ≈ 3.06.
                x = (CircleCenterPoint.X + Math.Sqrt(2) * SmallRadius / 2 + CircleCenterPoint.X + Math.Sqrt(2) * LargeRadius / 2) / 2 + Math.Sqrt(2) * TextHeight / 6;
                y = (CircleCenterPoint.Y + Math.Sqrt(2) * SmallRadius / 2 + CircleCenterPoint.Y + Math.Sqrt(2) * LargeRadius / 2) / 2 + Math.Sqrt(2) * TextHeight / 6;
                z = CircleCenterPoint.Z;
                textStrings[2].Rotation = Math.PI / 4;
            }
            else
            {
                x = (CircleCenterPoint.X + Math.Sqrt(2) * SmallRadius / 2 + CircleCenterPoint.X + Math.Sqrt(2) * LargeRadius / 2) / 2 + Math.Sqrt(2) * TextHeight / 6;
                y = (CircleCenterPoint.Y - Math.Sqrt(2) * SmallRadius / 2 + CircleCenterPoint.Y - Math.Sqrt(2) * LargeRadius / 2) / 2 + Math.Sqrt(2) * TextHeight / 6;
                z = CircleCenterPoint.Z;
                // 7π/4 tilts the label down to the right so it follows the lower-right diagonal.
                textStrings[2].Rotation = 7 * Math.PI / 4;
            }
            textStrings[2].Location = new Point3d(x, y, z);
            textStrings[2].Contents = ShowString[5];
            if (Flag1)
            {
                // The left diagonal labels use a negative x shift, mirroring the right ones.
                x = (CircleCenterPoint.X - Math.Sqrt(2) * SmallRadius / 2 + CircleCenterPoint.X - Math.Sqrt(2) * LargeRadius / 2) / 2 - Math.Sqrt(2) * TextHeight / 6;
                y = (CircleCenterPoint.Y - Math.Sqrt(2) * SmallRadius / 2 + CircleCenterPoint.Y - Math.Sqrt(2) * LargeRadius / 2) / 2 + Math.Sqrt(2) * TextHeight / 6;
                z = CircleCenterPoint.Z;
                textStrings[4].Rotation = Math.PI / 4;
            }
            else
            {
                x = (CircleCenterPoint.X - Math.Sqrt(2) * SmallRadius / 2 + CircleCenterPoint.X - Math.Sqrt(2) * LargeRadius / 2) / 2 - Math.Sqrt(2) * TextHeight / 6;
                y = (CircleCenterPoint.Y + Math.Sqrt(2) * SmallRadius / 2 + CircleCenterPoint.Y + Math.Sqrt(2) * LargeRadius / 2) / 2 + Math.Sqrt(2) * TextHeight / 6;
                z = CircleCenterPoint.Z;
                textStrings[4].Rotation = 7 * Math.PI / 4;
            }
            textStrings[4].Location = new Point3d(x, y, z);
            textStrings[4].Contents = ShowString[2];

            // The first two guide lines are the full vertical and horizontal diameters of the
            // outer circle.
            x = CircleCenterPoint.X;
            y = CircleCenterPoint.Y + LargeRadius;
            z = CircleCenterPoint.Z;
            double endX = CircleCenterPoint.X;
            double endY = CircleCenterPoint.Y - LargeRadius;
            double endZ = CircleCenterPoint.Z;
            extendedLine[0] = new Line(new Point3d(x, y, z), new Point3d(endX, endY, endZ));
            x = CircleCenterPoint.X + LargeRadius;
            y = CircleCenterPoint.Y;
            z = CircleCenterPoint.Z;
            endX = CircleCenterPoint.X - LargeRadius;
            endY = CircleCenterPoint.Y;
            endZ = CircleCenterPoint.Z;
            extendedLine[1] = new Line(new Point3d(x, y, z), new Point3d(endX, endY, endZ));
            if (Flag2)
            {
                x = CircleCenterPoint.X + Math.Sqrt(2) * LargeRadius / 2;
                y = CircleCenterPoint.Y + Math.Sqrt(2) * LargeRadius / 2;
                endX = CircleCenterPoint.X + Math.Sqrt(2) * SmallRadius / 2;
                endY = CircleCenterPoint.Y + Math.Sqrt(2) * SmallRadius / 2;
            }
            else
            {
                x = CircleCenterPoint.X + Math.Sqrt(2) * LargeRadius / 2;
                y = CircleCenterPoint.Y - Math.Sqrt(2) * LargeRadius / 2;
                endX = CircleCenterPoint.X + Math.Sqrt(2) * SmallRadius / 2;
                endY = CircleCenterPoint.Y - Math.Sqrt(2) * SmallRadius / 2;
            }
            // z here still holds CircleCenterPoint.Z from the horizontal line above.
            extendedLine[2] = new Line(new Point3d(x, y, z), new Point3d(endX, endY, endZ));
            if (Flag1)
            {
                x = CircleCenterPoint.X - Math.Sqrt(2) * LargeRadius / 2;
                y = CircleCenterPoint.Y - Math.Sqrt(2) * LargeRadius / 2;
                endX = CircleCenterPoint.X - Math.Sqrt(2) * SmallRadius / 2;
                endY = CircleCenterPoint.Y - Math.Sqrt(2) * SmallRadius / 2;
            }
            else
            {
                x = CircleCenterPoint.X - Math.Sqrt(2) * LargeRadius / 2;
                y = CircleCenterPoint.Y + Math.Sqrt(2) * LargeRadius / 2;
                endX = CircleCenterPoint.X - Math.Sqrt(2) * SmallRadius / 2;
                endY = CircleCenterPoint.Y + Math.Sqrt(2) * SmallRadius / 2;
            }
            extendedLine[3] = new Line(new Point3d(x, y, z), new Point3d(endX, endY, endZ));
            // The four radii of the inner circle point to +X, +Y, -Y and -X. Two of them bound
            // each filled quarter.
            endX = CircleCenterPoint.X + SmallRadius;
            endY = CircleCenterPoint.Y;
            Line line = new Line(CircleCenterPoint, new Point3d(endX, endY, endZ));
            endX = CircleCenterPoint.X;
            endY = CircleCenterPoint.Y + SmallRadius;
            Line line2 = new Line(CircleCenterPoint, new Point3d(endX, endY, endZ));
            endX = CircleCenterPoint.X;
            endY = CircleCenterPoint.Y - SmallRadius;
            Line line3 = new Line(CircleCenterPoint, new Point3d(endX, endY, endZ));
            endX = CircleCenterPoint.X - SmallRadius;
            endY = CircleCenterPoint.Y;
            Line line4 = new Line(CircleCenterPoint, new Point3d(endX, endY, endZ));
            // Only the guide lines take LineColor. The radii and arcs keep their default color.
            if (LineColor != 0)
            {
                extendedLine[0].ColorIndex = LineColor;
                extendedLine[1].ColorIndex = LineColor;
                extendedLine[2].ColorIndex = LineColor;
                extendedLine[3].ColorIndex = LineColor;
            }
            // This arc spans π to about 4.712 radians, the lower-left quarter of the inner circle.
            // It closes the second hatch with the -Y and -X radii.
            Arc arc = new Arc(CircleCenterPoint, SmallRadius, Math.PI, 4.71238898038469);
            // This arc spans 2π to 5π/2, the same directions as 0 to π/2. It closes the first
            // hatch with the +X and +Y radii.
            Arc arc2 = new Arc(CircleCenterPoint, SmallRadius, 2.0 * Math.PI, 5 * Math.PI / 2);
            if (CircleColor != 0)
            {
                circles[0].ColorIndex = CircleColor;
                circles[1].ColorIndex = CircleColor;
            }
            if (!string.IsNullOrEmpty(LayerName))
            {
                arc.Layer = LayerName;
                arc2.Layer = LayerName;
                line.Layer = LayerName;
                line2.Layer = LayerName;
                line3.Layer = LayerName;
                line4.Layer = LayerName;
            }
            // Appending here gives these entities ObjectIds, so AppendIfNew later skips them in
            // model space.
            BlockTableRecord.AppendEntity(arc);
            BlockTableRecord.AppendEntity(arc2);
            BlockTableRecord.AppendEntity(line);
            BlockTableRecord.AppendEntity(line2);
            BlockTableRecord.AppendEntity(line3);
            BlockTableRecord.AppendEntity(line4);
            wd.Geometry.Draw(arc);
            wd.Geometry.Draw(arc2);
            wd.Geometry.Draw(line);
            wd.Geometry.Draw(line2);
            wd.Geometry.Draw(line3);
            wd.Geometry.Draw(line4);
            Database workingDatabase = HostApplicationServices.WorkingDatabase;
            using (Transaction transaction = workingDatabase.TransactionManager.StartTransaction())
            {
                BlockTable blockTable = transaction.GetObject(workingDatabase.BlockTableId, OpenMode.ForRead) as BlockTable;
                // Model space is opened here for this transaction only.
                BlockTableRecord modelSpace = (transaction.GetObject(blockTable[BlockTableRecord.ModelSpace]
                    , OpenMode.ForWrite) as BlockTableRecord);
                // This collection holds the boundary of the upper-right filled quarter: +X radius,
                // +Y radius and arc2.
                ObjectIdCollection objectIdCollection = new ObjectIdCollection();
                AppendIfNew(modelSpace, transaction, line);
                AppendIfNew(modelSpace, transaction, line2);
                AppendIfNew(modelSpace, transaction, arc2);
                // The hatch loop needs database ObjectIds, so the boundary entities must be in
                // the database before their ids are read.
                objectIdCollection.Add(line.ObjectId);
                objectIdCollection.Add(line2.ObjectId);
                objectIdCollection.Add(arc2.ObjectId);
                Hatch hatch = new Hatch();
                // The hatch is added to the database before its pattern and loop are set.
                modelSpace.AppendEntity(hatch);
                transaction.AddNewlyCreatedDBObject(hatch, true);
                hatch.SetHatchPattern(HatchPatternType.PreDefined, "SOLID");
                hatch.SetDatabaseDefaults();
                hatch.Associative = true;
                // Associative is set before AppendLoop so the hatch follows its boundary objects.
                hatch.AppendLoop(HatchLoopTypes.SelfIntersecting, objectIdCollection);
                hatch.PatternScale = 1;
                hatch.PatternAngle = 0;
                if (CircleColor != 0)
                {
                    hatch.ColorIndex = CircleColor;
                }
                // EvaluateHatch computes the fill from the loop so it can be drawn at once.
                hatch.EvaluateHatch(false);
                if (!string.IsNullOrEmpty(LayerName))
                {
                    hatch.Layer = LayerName;
                }
                wd.Geometry.Draw(hatch);
            }
            using (Transaction transaction = workingDatabase.TransactionManager.StartTransaction())
            {
                BlockTable blockTable = transaction.GetObject(workingDatabase.BlockTableId, OpenMode.ForRead) as BlockTable;
                BlockTableRecord modelSpace = (transaction.GetObject(blockTable[BlockTableRecord.ModelSpace]
                    , OpenMode.ForWrite) as BlockTableRecord);
                // This collection holds the boundary of the lower-left filled quarter: the arc,
                // the -Y radius and the -X radius.
                ObjectIdCollection objectIdCollection = new ObjectIdCollection();
                AppendIfNew(modelSpace, transaction, arc);
                AppendIfNew(modelSpace, transaction, line3);
                AppendIfNew(modelSpace, transaction, line4);
                objectIdCollection.Add(arc.ObjectId);
                objectIdCollection.Add(line3.ObjectId);
                objectIdCollection.Add(line4.ObjectId);
                Hatch hatch = new Hatch();
                modelSpace.AppendEntity(hatch);
                transaction.AddNewlyCreatedDBObject(hatch, true);
                hatch.SetHatchPattern(HatchPatternType.PreDefined, "SOLID");
                hatch.SetDatabaseDefaults();
                hatch.Associative = true;
                hatch.AppendLoop(HatchLoopTypes.SelfIntersecting, objectIdCollection);
                hatch.PatternScale = 1;
                hatch.PatternAngle = 0;
                hatch.SetHatchPattern(HatchPatternType.PreDefined, "SOLID");
                hatch.EvaluateHatch(false);
                if (!string.IsNullOrEmpty(LayerName))
                {
                    hatch.Layer = LayerName;
                }
                // Unlike the first hatch, this color is assigned even when CircleColor is 0.
                hatch.ColorIndex = CircleColor;
                wd.Geometry.Draw(hatch);
                for (int i = 0; i < 6; i++)
                {
                    if (i < 4)
                    {
                        if (!string.IsNullOrEmpty(LayerName))
                        {
                            extendedLine[i].Layer = LayerName;
                        }
                        wd.Geometry.Draw(extendedLine[i]);
                    }
                    if (!string.IsNullOrEmpty(LayerName))
                    {
                        textStrings[i].Layer = LayerName;
                    }
                    textStrings[i].ColorIndex = CircleColor;

                    wd.Geometry.Draw(textStrings[i]);
                }
            }
            // The extra label is drawn only here, under the same IsData check that created it.
            if (IsData)
            {
                if (!string.IsNullOrEmpty(LayerName))
                {
                    textStrings[6].Layer = LayerName;
                }
                textStrings[6].ColorIndex = CircleColor;
                wd.Geometry.Draw(textStrings[6]);
            }
            if (!string.IsNullOrEmpty(LayerName))
            {
                circles[0].Layer = LayerName;
                circles[1].Layer = LayerName;
            }
            // The circles are drawn last and are never added to the database.
            wd.Geometry.Draw(circles[0]);
            wd.Geometry.Draw(circles[1]);
        }
        /// <summary>
        /// Adds an entity to the record and to the transaction only if it has no ObjectId yet. An
        /// entity already in a database is left where it is, so it is never appended twice.
        /// </summary>
        private static void AppendIfNew(BlockTableRecord record, Transaction transaction, Entity entity)
        {
            if (entity.ObjectId.IsNull)
            {
                record.AppendEntity(entity);
                transaction.AddNewlyCreatedDBObject(entity, true);
            }
        }
    }
}
