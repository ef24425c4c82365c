/*
 * Draws a circular marker into a WorldDraw viewport: a circle at Outpos, which HatchType can leave
 * half or fully filled with a SOLID hatch, plus a leader line and a rotated MText label pointing
 * out from the circle at 30 degrees. Callers set the public fields and then call Create. Create
 * builds each entity in memory and passes it to wd.Geometry.Draw. For the hatched cases it first
 * adds the boundary entities and the hatch to model space inside a transaction, so the hatch loop
 * can reference their ObjectIds. HatchType 0 fills the right half, 2 the left half and 1 the whole
 * circle; any other value draws only the leader and text.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using System;

namespace AeccCustomDraw.Logic
{
    internal class CGPCirLineHM
    {
        public double Radius;
        public string TextString;
        public double LineLength;
        public double TextHeight;
        /// <summary>
        /// Selects the fill: 0 fills the right half, 1 the full disc, 2 the left half; any other
        /// value draws no circle at all.
        /// </summary>
        public long HatchType;
        public string LayerName;
        /// <summary>
        /// Centre of the circle; the leader, text anchor, diameter and arc are all measured from
        /// this point.
        /// </summary>
        public Point3d Outpos;
        /// <summary>
        /// Applied as ColorIndex to every drawn entity; the default 256 is the AutoCAD ByLayer
        /// index.
        /// </summary>
        public UInt16 Color;
        /// <summary>
        /// Overwritten with the model space record in the HatchType 0 or 2 branch; Create does not
        /// read it before that.
        /// </summary>
        public BlockTableRecord BlockTableRecord;
        public CGPCirLineHM()
        {
            TextString = string.Empty;
            Radius = 0;
            TextHeight = 1;
            LineLength = 0;
            HatchType = 0;
            LayerName = "";
            Color = 256;
        }
        ~CGPCirLineHM()
        {

        }
        public void Create(WorldDraw wd)
        {
            Vector3d zAxis = new Vector3d(0.0, 0.0, 1.0);
            Arc ac = null;
            MText mt = new MText();
            Line li = new Line();
            Line li2 = new Line();

            Circle circle = new Circle(Outpos, zAxis, this.Radius);
            Point3d ptIns = new Point3d();
            double x = 0, y = 0, z = 0;
            double x1 = 0, y1 = 0, z1 = 0;
            double x2 = 0, y2 = 0;

            mt.TextHeight = TextHeight;
            mt.Width = 0.0;
            mt.Rotation = System.Math.PI / 6;
            mt.Attachment = AttachmentPoint.BottomCenter;
            // Places the text anchor at the midpoint of the leader along the 30-degree ray, e.g.
            // Outpos (0,0,0), Radius 2, LineLength 4 gives distance 4 and a location of (3.464,
            // 2.0).
            x = Outpos.X + (this.Radius + LineLength / 2) * System.Math.Cos(System.Math.PI / 6);
            y = Outpos.Y + (this.Radius + LineLength / 2) * System.Math.Sin(System.Math.PI / 6);
            z = Outpos.Z;
            ptIns = new Point3d(x, y, z);

            mt.Location = ptIns;
            mt.Contents = TextString;
            // The leader starts on the circle edge and ends LineLength further out on the same
            // ray; with the numbers above it runs from (1.732, 1.0) to (5.196, 3.0).
            x = Outpos.X + this.Radius * System.Math.Cos(System.Math.PI / 6);
            y = Outpos.Y + this.Radius * System.Math.Sin(System.Math.PI / 6);
            z = Outpos.Z;
            x1 = Outpos.X + (this.Radius + LineLength) * System.Math.Cos(System.Math.PI / 6);
            y1 = Outpos.Y + (this.Radius + LineLength) * System.Math.Sin(System.Math.PI / 6);
            z1 = Outpos.Z;
            li = new Line(new Point3d(x, y, z), new Point3d(x1, y1, z1));

            // Vertical diameter through the centre; together with the half arc it closes the
            // half-disc that becomes the hatch boundary.
            x = Outpos.X;
            y = Outpos.Y - this.Radius;
            x2 = Outpos.X;
            y2 = Outpos.Y + this.Radius;
            li2 = new Line(new Point3d(x, y, z), new Point3d(x2, y2, z1));
            // Arcs run counterclockwise from the start angle to the end angle, so PI/2..3PI/2
            // sweeps the left half through 180 degrees and 3PI/2..5PI/2 sweeps the right half
            // through 0 degrees.
            if (HatchType == 2)
            { ac = new Arc((new Point3d(Outpos.X, Outpos.Y, Outpos.Z)), this.Radius, Math.PI / 2, Math.PI * 3 / 2); }
            else if (HatchType == 0)
            {
                ac = new Arc((new Point3d(Outpos.X, Outpos.Y, Outpos.Z)), this.Radius, System.Math.PI * 3 / 2, Math.PI * 5 / 2);
            }
            if (HatchType == 0 || HatchType == 2)
            {
                // An empty LayerName leaves each entity on its default layer rather than assigning
                // a blank name.
                if(!string.IsNullOrEmpty(LayerName))
                {
                    li2.Layer = LayerName;
                    ac.Layer = LayerName;
                }
                // The diameter and arc are drawn before they are added to the database; the fill
                // drawn later covers the same half.
                li2.ColorIndex = Color;
                ac.ColorIndex = Color;
                wd.Geometry.Draw(li2);
                wd.Geometry.Draw(ac);
                Database db = HostApplicationServices.WorkingDatabase;
                // The hatch boundary needs database ObjectIds, so the line and arc are added to
                // the database before the loop is appended. The transaction is never committed,
                // so they and the circle are drawn, not kept.
                using (Transaction trans = db.TransactionManager.StartTransaction())
                {
                    BlockTable bt = trans.GetObject(db.BlockTableId, OpenMode.ForRead) as BlockTable;
                    BlockTableRecord = trans.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForWrite) as BlockTableRecord;
                    BlockTableRecord.AppendEntity(li2);
                    trans.AddNewlyCreatedDBObject(li2, true);
                    BlockTableRecord.AppendEntity(ac);
                    trans.AddNewlyCreatedDBObject(ac, true);
                    ObjectIdCollection boundaryIds = new ObjectIdCollection();
                    boundaryIds.Add(li2.ObjectId);
                    boundaryIds.Add(ac.ObjectId);
                    // The hatch is appended to model space before its loop is added, so it already
                    // has a database identity when it becomes associative.
                    Hatch _hchObject = new Hatch();
                    BlockTableRecord.AppendEntity(_hchObject);
                    trans.AddNewlyCreatedDBObject(_hchObject, true);
                    _hchObject.SetHatchPattern(HatchPatternType.PreDefined, "SOLID");
                    _hchObject.SetDatabaseDefaults();
                    _hchObject.Associative = true;
                    // The loop is made from the two ObjectIds collected above; it is only valid
                    // because both entities were appended first.
                    _hchObject.AppendLoop(HatchLoopTypes.SelfIntersecting, boundaryIds);
                    _hchObject.PatternScale = 1;
                    _hchObject.PatternAngle = 0;
                    _hchObject.SetHatchPattern(HatchPatternType.PreDefined, "SOLID");
                    // Computes the fill geometry from the loop so the hatch has something to draw.
                    _hchObject.EvaluateHatch(false);
                    if (!string.IsNullOrEmpty(LayerName))
                    {
                        _hchObject.Layer = LayerName;
                        circle.Layer = LayerName;
                    }
                    _hchObject.ColorIndex = Color;
                    circle.ColorIndex = Color;
                    // The circle outline is drawn after the hatch, so the full outline shows over
                    // the half fill.
                    BlockTableRecord.AppendEntity(circle);
                    trans.AddNewlyCreatedDBObject(circle, true);
                    wd.Geometry.Draw(_hchObject);
                    wd.Geometry.Draw(circle);
                }
            }
            else if (HatchType == 1)
            {
                if (!string.IsNullOrEmpty(LayerName))
                {
                    circle.Layer = LayerName;
                }
                circle.ColorIndex = Color;
                Database db = HostApplicationServices.WorkingDatabase;
                // As in the half-fill branch, this transaction is not committed, so the circle and
                // hatch are only drawn.
                using (Transaction trans = db.TransactionManager.StartTransaction())
                {
                    BlockTable bt = trans.GetObject(db.BlockTableId, OpenMode.ForRead) as BlockTable;
                    BlockTableRecord modelSpace = trans.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForWrite) as BlockTableRecord;
                    // The ObjectId returned by AppendEntity becomes the single loop that fills the
                    // whole disc.
                    ObjectId circleId = modelSpace.AppendEntity(circle);
                    trans.AddNewlyCreatedDBObject(circle, true);
                    wd.Geometry.Draw(circle);
                    ObjectIdCollection boundaryIds = new ObjectIdCollection();
                    boundaryIds.Add(circleId);
                    Hatch _hchObject = new Hatch();
                    _hchObject.SetHatchPattern(HatchPatternType.PreDefined, "SOLID");
                    _hchObject.SetDatabaseDefaults();
                    _hchObject.Associative = true;
                    _hchObject.AppendLoop(HatchLoopTypes.SelfIntersecting, boundaryIds);
                    _hchObject.PatternScale = 1;
                    _hchObject.PatternAngle = 0;
                    _hchObject.SetHatchPattern(HatchPatternType.PreDefined, "SOLID");
                    _hchObject.EvaluateHatch(false);
                    if (!string.IsNullOrEmpty(LayerName))
                    {
                        _hchObject.Layer = LayerName;
                    }
                    _hchObject.ColorIndex = Color;
                    // Unlike the half-fill branch, the hatch is appended only after its loop and
                    // properties are set.
                    modelSpace.AppendEntity(_hchObject);
                    trans.AddNewlyCreatedDBObject(_hchObject, true);
                    wd.Geometry.Draw(_hchObject);
                }
            }
            // The label and leader are drawn for every HatchType, including values that draw no
            // circle.
            if (!string.IsNullOrEmpty(LayerName))
            {
                mt.Layer = LayerName;
                li.Layer = LayerName;
            }
            mt.ColorIndex = Color;
            li.ColorIndex = Color;
            wd.Geometry.Draw(mt);
            wd.Geometry.Draw(li);
        }
    }
}
