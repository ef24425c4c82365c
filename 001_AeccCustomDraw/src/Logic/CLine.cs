/*
 * Describes a line segment by two endpoints plus color, linetype code and layer, and draws it
 * through a WorldDraw context as a Line entity that is never added to the database. Create builds
 * the Line, applies styling only when it is set, loads a missing linetype into the working
 * database, then passes the entity to the draw geometry.
 */
using System;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.GraphicsInterface;

namespace AeccCustomDraw.Logic
{
    public class CLine
    {
        public Point3d m_acgePos1;
        public Point3d m_acgePos2;
        /// <summary>
        /// Code 1 selects DASHED and 2 selects DASHED2; any other value leaves the entity's
        /// linetype as it is.
        /// </summary>
        public double LineStyle;
        public string LayerName;
        /// <summary>
        /// Zero means no explicit color, and Create then skips both the color and the linetype.
        /// </summary>
        public UInt16 Color;

        public BlockTableRecord BlockTableRecord;
        public CLine(Point3d beginpos, Point3d endpos)
        {
            m_acgePos1 = beginpos;
            m_acgePos2 = endpos;

            LineStyle = 0;
            Color = 0;
            LayerName = "";
        }

        ~CLine()
        {

        }

        public void Create(WorldDraw wd)  
        {  
            Database acCurDb;  
            acCurDb = HostApplicationServices.WorkingDatabase;  

            Line acLine = new Line(m_acgePos1, m_acgePos2);

            int tempColor = acLine.ColorIndex;

            if (Color != 0)
            {
                acLine.ColorIndex = Color;

                string lineTypeName = string.Empty;

                switch (LineStyle)
                {
                    case 1d:
                        lineTypeName = "DASHED";
                        break;

                    case 2d:
                        lineTypeName = "DASHED2";
                        break;

                    default:
                        lineTypeName = "";
                        break;
                }

                if (!string.IsNullOrEmpty(lineTypeName))
                {
                    using (Transaction acTrans = acCurDb.TransactionManager.StartOpenCloseTransaction())
                    {
                        LinetypeTable acLtTbl = (LinetypeTable)acTrans.GetObject(acCurDb.LinetypeTableId, OpenMode.ForRead);
                        // Loading from acadiso.lin first ensures the name exists in the database
                        // before it is assigned to the entity below.
                        if (!acLtTbl.Has(lineTypeName))
                            acCurDb.LoadLineTypeFile(lineTypeName, "acadiso.lin");
                        acTrans.Commit();
                    }
                    acLine.Linetype = lineTypeName;
                }
            }

            // An empty name keeps the layer the new Line starts with.
            if (!string.IsNullOrEmpty(LayerName))
                acLine.Layer = LayerName;

            wd.Geometry.Draw(acLine);
        }
    }
}
