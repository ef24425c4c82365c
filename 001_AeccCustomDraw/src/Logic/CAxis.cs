/*
 * Builds a vertical scale of ticks and numeric labels centred on Outpos: a centre line, a "0"
 * label at Outpos.Y, and four ticks with labels 10 to 40 on each side. Callers fill the public
 * fields and then call one of two Create overloads, which compute the same geometry.
 * Create(Transaction) appends every Line and MText to BlockTableRecord and registers it with the
 * given transaction, so the scale becomes part of the drawing once that transaction is committed.
 * Create(WorldDraw) sends the same shapes to the viewport through wd.Geometry.Draw and leaves the
 * database untouched.
 */
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.EditorInput;

namespace AeccCustomDraw.Logic
{
    class CAxis   //建立高地圖標尺
    {
        public List<string> ShowTxt = new List<string>(new string[9]);
        public double Angle	;		//角度
        /// <summary>
        /// Half-length of the centre line, which runs from Outpos.Y + sLength down to Outpos.Y -
        /// sLength.
        /// </summary>
        public double sLength;		//外突長度
        /// <summary>
        /// Vertical step between ticks: tick i (1 to 4) sits i * Space below or above Outpos.Y.
        /// </summary>
        public double Space	;		//間距
        /// <summary>
        /// Full width of each horizontal tick, centred on Outpos.X; every label is placed 0.5
        /// further left than the tick's left end.
        /// </summary>
        public double aLength;		//根數
        public double TextHeight;
        public string LayerName;	//圖層
        /// <summary>
        /// Centre of the scale; both Create overloads measure every coordinate from it.
        /// </summary>
        public Point3d Outpos;		//電桿位置
        public ushort Color;			//顏色
        /// <summary>
        /// Target of Create(Transaction); it must already be open for write in the caller's
        /// transaction, while Create(WorldDraw) never reads it.
        /// </summary>
        public BlockTableRecord BlockTableRecord;
        public CAxis()
        {
            // Defaults run 40 down to 0 and back up to 40, nine entries mirrored around the
            // middle.
            ShowTxt[0] = "40";   //預設值
            ShowTxt[1] = "30";
            ShowTxt[2] = "20";
            ShowTxt[3] = "10";
            ShowTxt[4] = "0";
            ShowTxt[5] = "10";
            ShowTxt[6] = "20";
            ShowTxt[7] = "30";
            ShowTxt[8] = "40";
            // Every size starts at zero, so callers must set them; with Space left at zero all
            // ticks and labels collapse onto Outpos.Y, and with aLength at zero the ticks have no
            // length.
            sLength	= 0.0;		
            Space = 0.0;		
            aLength = 0.0;		
            TextHeight = 0.0;
            LayerName = "";
            Color = 0;
	      }
        ~CAxis()
        { }

        /// <summary>
        /// Persists the scale: each entity is appended to BlockTableRecord and then registered with
        /// acTrans, so it is kept or discarded together with that transaction.
        /// </summary>
        public void Create(Transaction acTrans)//繪出高地圖標尺
        {
            double x1, y1, x2, y2, z;
            Line pEntity = null;
            MText acadText = null;
            string textStr;
            int i;
            // Number of ticks on each side; labels are i * 10 whatever Space is, so they read 10,
            // 20, 30, 40.
            int NumberSpace = 4;

            // Centre line, spanning 2 * sLength vertically through Outpos.
            x1 = Outpos.X;         //中心線
            y1 = Outpos.Y + sLength;
            x2 = Outpos.X;
            y2 = Outpos.Y - sLength;
            z = Outpos.Z;
            Point3d pt1 = new Point3d(x1, y1, 0.0);
            Point3d pt2 = new Point3d(x2, y2, z);
            pEntity = new Line(pt1, pt2);
            pEntity.ColorIndex = Color;
            // An empty LayerName leaves the entity on its default layer.
            if (LayerName != string.Empty)
            {
                pEntity.Layer = LayerName;
            }
            // AppendEntity comes before AddNewlyCreatedDBObject so the object is database-resident
            // when the transaction takes ownership of it.
            BlockTableRecord.AppendEntity(pEntity);
            acTrans.AddNewlyCreatedDBObject(pEntity, true);

            // The zero mark gets a label only; no horizontal tick is drawn at Outpos.Y.
            x1 = Outpos.X - aLength / 2 - 0.5;
            y1 = Outpos.Y;
            z = Outpos.Z;
            pt1 = new Point3d(x1, y1, z);
            acadText = new MText();
            {
                acadText.ColorIndex = Color;
                acadText.TextHeight = TextHeight;
                acadText.Width = 0.0;
                // MiddleRight puts the vertical middle of the text's right edge on Location, so
                // labels grow leftwards, away from the ticks.
                acadText.Attachment = AttachmentPoint.MiddleRight;
                acadText.Location = pt1;
                acadText.Contents = "0";
                if (!String.IsNullOrEmpty(LayerName))
                {
                    acadText.Layer = LayerName;
                }
                BlockTableRecord.AppendEntity(acadText);
                acTrans.AddNewlyCreatedDBObject(acadText, true);
            }
            // Ticks below the centre. Example: Outpos (100, 50), Space 5, aLength 4 gives lines at
            // y 45, 40, 35, 30 running from x 98 to 102, with labels 10 to 40 ending at x 97.5.
            for (i = 1; i <= NumberSpace; i++)
            {
                textStr = string.Format("{0}", (i * 10));

                x1 = Outpos.X - aLength / 2 - 0.5;
                y1 = Outpos.Y - (i * Space);
                pt1 = new Point3d(x1, y1, z);
                acadText = new MText();
                acadText.ColorIndex = Color;  
                acadText.TextHeight = TextHeight;
                acadText.Width = 0.0;
                acadText.Attachment = AttachmentPoint.MiddleRight;
                acadText.Location = pt1;
                acadText.Contents = textStr;
                if (!String.IsNullOrEmpty(LayerName))
                {
                    acadText.Layer = LayerName;
                }
                BlockTableRecord.AppendEntity(acadText);
                acTrans.AddNewlyCreatedDBObject(acadText, true);

                x1 = Outpos.X - aLength / 2;
                x2 = Outpos.X + aLength / 2;
                y2 = Outpos.Y - (i * Space);
                pt1 = new Point3d(x1, y2, z);
                pt2 = new Point3d(x2, y2, z);
                pEntity = new Line(pt1, pt2);
                pEntity.ColorIndex = Color;
                if (!String.IsNullOrEmpty(LayerName))
                {
                    pEntity.Layer = LayerName;
                }
                BlockTableRecord.AppendEntity(pEntity);
                acTrans.AddNewlyCreatedDBObject(pEntity, true);
            }
            // Mirror of the loop above with + instead of -, giving ticks at y 55, 60, 65, 70 for
            // the same example values.
            for (i = 1; i <= NumberSpace; i++)
            {
                textStr = string.Format("{0}", i * 10);

                x1 = Outpos.X - aLength / 2 - 0.5;
                y1 = Outpos.Y + (i * Space);
                pt1 = new Point3d(x1, y1, z);
                acadText = new MText();
                acadText.ColorIndex = Color;
                acadText.TextHeight = TextHeight;
                acadText.Width = 0.0;
                acadText.Attachment = AttachmentPoint.MiddleRight;
                acadText.Location = pt1;
                acadText.Contents = textStr;
                if (!String.IsNullOrEmpty(LayerName))
                {
                    acadText.Layer = LayerName;
                }
                BlockTableRecord.AppendEntity(acadText);
                acTrans.AddNewlyCreatedDBObject(acadText, true);

                x1 = Outpos.X - aLength / 2;
                x2 = Outpos.X + aLength / 2;
                y2 = Outpos.Y + (i * Space);
                pt1 = new Point3d(x1, y2, z);
                pt2 = new Point3d(x2, y2, z);
                pEntity = new Line(pt1, pt2);
                pEntity.ColorIndex = Color;
                if (!String.IsNullOrEmpty(LayerName))
                {
                    pEntity.Layer = LayerName;
                }
                BlockTableRecord.AppendEntity(pEntity);
                acTrans.AddNewlyCreatedDBObject(pEntity, true);
            }

        }
        /// <summary>
        /// Preview variant: computes the same points as Create(Transaction) but only hands the
        /// entities to wd.Geometry.Draw, so nothing is added to a database and BlockTableRecord is
        /// not needed.
        /// </summary>
        public void Create(WorldDraw wd)   //繪出高地圖標尺
        {
            double x1, y1, x2, y2, z;
            Line pEntity = null;
            MText acadText = null;
            string textStr;
            int i;
            int NumberSpace = 4;

            x1 = Outpos.X;         //中心線
            y1 = Outpos.Y + sLength;
            x2 = Outpos.X;
            y2 = Outpos.Y - sLength;
            z = Outpos.Z;
            Point3d pt1 = new Point3d(x1, y1, 0.0);
            Point3d pt2 = new Point3d(x2, y2, z);
            pEntity = new Line(pt1, pt2);
            pEntity.ColorIndex = Color;
            if (LayerName != string.Empty)
            {
                pEntity.Layer = LayerName;
            }
            wd.Geometry.Draw(pEntity);


            x1 = Outpos.X - aLength / 2 - 0.5;
            y1 = Outpos.Y;
            z = Outpos.Z;
            pt1 = new Point3d(x1, y1, z);
            // This single MText is reused for every label below; each Draw call comes right after
            // its Location and Contents are reassigned.
            acadText = new MText();
            {
                acadText.ColorIndex = Color;
                acadText.TextHeight = TextHeight;
                acadText.Width = 0.0;
                acadText.Attachment = AttachmentPoint.MiddleRight;
                acadText.Location = pt1;
                acadText.Contents = "0";
                if (!String.IsNullOrEmpty(LayerName))
                {
                    acadText.Layer = LayerName;
                }
                wd.Geometry.Draw(acadText);
            }
            for (i = 1; i <= NumberSpace; i++)
            {
                textStr = string.Format("{0}", (i * 10));

                x1 = Outpos.X - aLength / 2 - 0.5;
                y1 = Outpos.Y - (i * Space);
                pt1 = new Point3d(x1, y1, z);
                acadText.ColorIndex = Color;
                acadText.TextHeight = TextHeight;
                acadText.Width = 0.0;
                acadText.Attachment = AttachmentPoint.MiddleRight;
                acadText.Location = pt1;
                acadText.Contents = textStr;
                if (!String.IsNullOrEmpty(LayerName))
                {
                    acadText.Layer = LayerName;
                }
                wd.Geometry.Draw(acadText);

                x1 = Outpos.X - aLength / 2;
                x2 = Outpos.X + aLength / 2;
                y2 = Outpos.Y - (i * Space);
                pt1 = new Point3d(x1, y2, z);
                pt2 = new Point3d(x2, y2, z);
                pEntity = new Line(pt1, pt2);
                pEntity.ColorIndex = Color;
                if (!String.IsNullOrEmpty(LayerName))
                {
                    pEntity.Layer = LayerName;
                }
                wd.Geometry.Draw(pEntity);
            }
            for (i = 1; i <= NumberSpace; i++)
            {
                textStr = string.Format("{0}", i * 10);

                x1 = Outpos.X - aLength / 2 - 0.5;
                y1 = Outpos.Y + (i * Space);
                pt1 = new Point3d(x1, y1, z);
                acadText.ColorIndex = Color;
                acadText.TextHeight = TextHeight;
                acadText.Width = 0.0;
                acadText.Attachment = AttachmentPoint.MiddleRight;
                acadText.Location = pt1;
                acadText.Contents = textStr;
                if (!String.IsNullOrEmpty(LayerName))
                {
                    acadText.Layer = LayerName;
                }
                wd.Geometry.Draw(acadText);

                x1 = Outpos.X - aLength / 2;
                x2 = Outpos.X + aLength / 2;
                y2 = Outpos.Y + (i * Space);
                pt1 = new Point3d(x1, y2, z);
                pt2 = new Point3d(x2, y2, z);
                pEntity = new Line(pt1, pt2);
                pEntity.ColorIndex = Color;
                if (!String.IsNullOrEmpty(LayerName))
                {
                    pEntity.Layer = LayerName;
                }
                wd.Geometry.Draw(pEntity);
            }

        }
    }
}
