/*
 * Draws a marker made of a circle on a vertical line, with one half of the circle filled solid,
 * plus three rotated text labels, for display through a WorldDraw. Callers set Outpos, Radius,
 * LineLength, TextHeight and the ShowTxt entries, with Initialize supplying default label text,
 * then call Create. To fill the half circle, Create appends the diameter line and half-circle arc
 * to model space of the working database inside a transaction it disposes without committing,
 * builds a solid hatch from their object IDs and draws it; the other shapes are drawn without
 * touching the database.
 */
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.ApplicationServices;

namespace AeccCustomDraw.Logic
{
    class CGPCirLine  //建立高地按比例
    {
        public List<string> ShowTxt = new List<string>(new string[3]);    //文字方塊

        public double Radius;		//圓半徑
        public string TextString;	//文字
        public double LineLength;	//外突長度
        public double TextHeight;	//字高
        public long HatchType;		//填實型式
        public bool IsLeftHatch;	//繪圖方向，true：向左
        public string LayerName;	//圖層 Ex."2-5MM,1.5M&120M"
        public Point3d Outpos;		//圓中心座標
        public ushort Color;			//顏色
        public BlockTableRecord BlockTableRecord;

        public CGPCirLine()
        {   
            TextString = string.Empty;
            Radius = 0.0;
            TextHeight = 1.0;
            LineLength = 0.0;
            HatchType = 0;
            LayerName = "";     
            // 256 is the ByLayer colour index, so entities take the colour of their layer until
            // Color is changed.
            Color = 256;
        }
        ~CGPCirLine()
        { }

        /// <summary>
        /// Fills ShowTxt, which Create reads for its three labels, and resets the sizes; unlike the
        /// constructor it sets TextHeight to 0, so a height must be assigned afterwards.
        /// </summary>
        public void Initialize()
        {
            ShowTxt[0] = "計算高";
            ShowTxt[1] = "Sta ?";
            ShowTxt[2] = string.Empty;
            Radius = 0.0;
            TextHeight = 0.0;
            LineLength = 0.0;
            IsLeftHatch = true;
            LayerName = string.Empty;
            Color = 256;
        }
        public void Create(WorldDraw wd)  //建立高地圖(按桿間距)
        {
            Vector3d Vec = new Vector3d(0.0, 0.0, 1.0);
            Arc pArc = null;
            MText[] pText = new MText[3];
            Line pLine1 = new Line();
            Line pLine2 = new Line();
            Circle pCircle;
            double x1, y1, z1, x2, y2, z2;
            Database acCurDb;
            for (int i = 0; i < 3; i++)
            { pText[i] = new MText(); }

            pCircle = new Circle(Outpos, Vec, Radius);
            x1 = 0.0;
            y1 = 0.0;
            z1 = 0.0;
            x2 = 0.0;
            y2 = 0.0;
            z2 = 0.0;
            for (int i = 0; i < 3; i++)
            {
                pText[i].TextHeight = TextHeight;
                pText[i].Width = 0.0;
                // A rotation of PI / 2 makes every label read upwards along the vertical line, and
                // BottomCenter anchors the middle of its baseline on Location.
                pText[i].Rotation = Math.PI / 2;
                pText[i].Attachment = AttachmentPoint.BottomCenter;
            }

            // Label 0 is centred between the circle's top and the line's top end, TextHeight / 3
            // left of the centre line. Example: Outpos (0, 0), Radius 2, LineLength 10, TextHeight
            // 1.5 gives (-0.5, 6).
            x1 = Outpos.X - (TextHeight / 3);
            y1 = (Outpos.Y + Radius + Outpos.Y + LineLength) / 2;
            z1 = Outpos.Z;
            pText[0].Location = new Point3d(x1, y1, z1);
            pText[0].Contents = ShowTxt[0];

            // Label 1 mirrors label 0 below the circle; with the example values it sits at (-0.5,
            // -6).
            x1 = Outpos.X - (TextHeight / 3);
            y1 = (Outpos.Y - Radius + Outpos.Y - LineLength) / 2;
            z1 = Outpos.Z;
            pText[1].Location = new Point3d(x1, y1, z1);
            pText[1].Contents = ShowTxt[1];

            // Label 2 shares label 1's height but sits right of the line; the extra TextHeight
            // allows for the rotated text extending leftwards from its baseline, giving (2.0, -6)
            // for the example.
            x1 = Outpos.X + (TextHeight / 3 + TextHeight);
            y1 = (Outpos.Y - Radius + Outpos.Y - LineLength) / 2;
            z1 = Outpos.Z;
            pText[2].Location = new Point3d(x1, y1, z1);
            pText[2].Contents = ShowTxt[2];

            x1 = Outpos.X;
            y1 = Outpos.Y + LineLength;
            z1 = Outpos.Z;
            x2 = Outpos.X;
            y2 = Outpos.Y - LineLength;
            z2 = Outpos.Z;
            pLine1 = new Line(new Point3d(x1, y1, z1), new Point3d(x2, y2, z2));    //先畫中心線

            // Vertical diameter of the circle; together with the half arc below it closes the
            // boundary that the hatch fills.
            x1 = Outpos.X;
            y1 = Outpos.Y - Radius;
            x2 = Outpos.X;
            y2 = Outpos.Y + Radius;
            pLine2 = new Line(new Point3d(x1, y1, z1), new Point3d(x2, y2, z2));

            // Arcs run counterclockwise: PI/2 to 3*PI/2 passes through the left side of the
            // circle, 3*PI/2 to 5*PI/2 through the right side.
            if (IsLeftHatch == true)
            {
                pArc = new Arc(new Point3d(Outpos.X, Outpos.Y, Outpos.Z), Radius, Math.PI / 2, 3 * Math.PI / 2);
            }
            else
            {
                pArc = new Arc(new Point3d(Outpos.X, Outpos.Y, Outpos.Z), Radius, 3 * Math.PI / 2, 5 * Math.PI / 2);
            }

            if (!String.IsNullOrEmpty(LayerName))
            {
                pLine2.Layer = LayerName;
                pArc.Layer = LayerName;
            }
            pLine2.ColorIndex = Color;
            pArc.ColorIndex = Color;
            wd.Geometry.Draw(pLine2);
            wd.Geometry.Draw(pArc);

            // The hatch loop is built from object IDs, so its boundary entities must be
            // database-resident; they go into model space of the working database rather than into
            // the BlockTableRecord field.
            acCurDb = HostApplicationServices.WorkingDatabase;
            // Disposing the transaction without Commit rolls back the appended line, arc and hatch
            // once the hatch has been drawn.
            using (Transaction acTrans = acCurDb.TransactionManager.StartTransaction())
            {
                BlockTable acBlkTbl;
                BlockTableRecord acBlkTblRec;
                acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead) as BlockTable;
                acBlkTblRec = acTrans.GetObject(acBlkTbl[BlockTableRecord.ModelSpace], OpenMode.ForWrite) as BlockTableRecord;

                ObjectIdCollection acObjIdColl = new ObjectIdCollection();
                ObjectId pId1 = acBlkTblRec.AppendEntity(pLine2);
                ObjectId pId2 = acBlkTblRec.AppendEntity(pArc);
                acTrans.AddNewlyCreatedDBObject(pLine2, true);
                acTrans.AddNewlyCreatedDBObject(pArc, true);
                acObjIdColl.Add(pId1);
                acObjIdColl.Add(pId2);

                Hatch pHatch = new Hatch();
                acBlkTblRec.AppendEntity(pHatch);
                acTrans.AddNewlyCreatedDBObject(pHatch, true);
                pHatch.SetHatchPattern(HatchPatternType.PreDefined, "SOLID");
                pHatch.SetDatabaseDefaults();
                pHatch.Associative = true;
                pHatch.AppendLoop(HatchLoopTypes.SelfIntersecting, acObjIdColl);
                pHatch.PatternScale = 1;
                pHatch.PatternAngle = 0;
                pHatch.SetHatchPattern(HatchPatternType.PreDefined, "SOLID");
                // EvaluateHatch computes the fill geometry from the appended loop before the hatch
                // is drawn.
                pHatch.EvaluateHatch(false);
                if (!String.IsNullOrEmpty(LayerName))
                {
                    pHatch.Layer = LayerName;
                }
                pHatch.ColorIndex = Color;
                wd.Geometry.Draw(pHatch);
            }
            
            // Labels are drawn after the hatch, then the full centre line and circle outline last.
            for (int i = 0; i < 3; i++)
            {
                if (!String.IsNullOrEmpty(LayerName))
                {
                    pText[i].Layer = LayerName;
                }
                pText[i].ColorIndex = Color;
                wd.Geometry.Draw(pText[i]);
            }
            if (!String.IsNullOrEmpty(LayerName))
            {
                pLine1.Layer = LayerName;
                pCircle.Layer = LayerName;
            }
            pLine1.ColorIndex = Color;
            pCircle.ColorIndex = Color;
            wd.Geometry.Draw(pLine1);
            wd.Geometry.Draw(pCircle);
        }
    }
}
