/*
 * Looks up, creates, shows and hides drawing layers within a caller-supplied transaction. The
 * name-based ChangeVisible calls Find and then the id-based overload. Both Create overloads add a
 * new layer record, register it with the transaction, and report any exception in an error dialog
 * instead of rethrowing it.
 */
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;

using System;
using System.Windows.Forms;

namespace Legacy.Autocad.Lib
{
    public class LayerUtil
    {
        /// <summary>
        /// Scans every layer record and compares names case-insensitively. It returns the first
        /// match's id, or ObjectId.Null when no layer has that name. Each record is opened for
        /// write even though it is only read here.
        /// </summary>
        public static ObjectId Find(string aLayerName, Database db, Transaction tr)
        {
            using (LayerTable vTabl = tr.GetObject(db.LayerTableId, OpenMode.ForRead) as LayerTable)
            {
                foreach (ObjectId vLayerTableRecId in vTabl)
                {
                    using (LayerTableRecord vLayerTableRec = tr.GetObject(vLayerTableRecId, OpenMode.ForWrite) as LayerTableRecord)
                    {
                        if (String.Compare(vLayerTableRec.Name, aLayerName, true) == 0)
                        {
                            return vLayerTableRec.ObjectId;
                        }
                    }
                }
            }

            return ObjectId.Null;
        }

        /// <summary>
        /// Create does not check for an existing name, so callers can use Find first. Any exception
        /// from opening the table, naming the record or adding it is shown in a message box, and
        /// ObjectId.Null is returned.
        /// </summary>
        public static ObjectId Create(string aLayerName, short aColorIndex, Database db, Transaction tr)
        {
            try
            {
                using (LayerTable vTabl = (LayerTable)tr.GetObject(db.LayerTableId, OpenMode.ForWrite))
                {
                    using (LayerTableRecord vLayerTableRec = new LayerTableRecord())
                    {
                        vLayerTableRec.Name = aLayerName;

                        // A color index of -1 leaves the new record's default color in place. Any
                        // other value is applied as an ACI color.
                        if (aColorIndex != -1)
                        {
                            vLayerTableRec.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.ByAci, aColorIndex);
                        }

                        ObjectId objId = vTabl.Add(vLayerTableRec);

                        // Registering the new record with the transaction makes it commit or roll
                        // back together with the other changes. This has to come after Add,
                        // because the record needs an id in the table first.
                        tr.AddNewlyCreatedDBObject(vLayerTableRec, true);

                        return objId;
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

            return ObjectId.Null;
        }

        /// <summary>
        /// Works like the color-index overload, except the given Color is always applied.
        /// </summary>
        public static ObjectId Create(string aLayerName, Autodesk.AutoCAD.Colors.Color aColor, Database db, Transaction tr)
        {
            try
            {
                using (LayerTable vTabl = (LayerTable)tr.GetObject(db.LayerTableId, OpenMode.ForWrite))
                {
                    using (LayerTableRecord vLayerTableRec = new LayerTableRecord())
                    {
                        vLayerTableRec.Name = aLayerName;
                        vLayerTableRec.Color = aColor;

                        ObjectId objId = vTabl.Add(vLayerTableRec);

                        tr.AddNewlyCreatedDBObject(vLayerTableRec, true);

                        return objId;
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

            return ObjectId.Null;
        }

        public static void ChangeVisible(ObjectId layerId, Database db, Transaction tr, bool visible = true)
        {
            using (LayerTableRecord vLayerTableRec = tr.GetObject(layerId, OpenMode.ForWrite) as LayerTableRecord)
            {
                // The layer's IsOff flag is the inverse of visible, so true turns the layer on.
                vLayerTableRec.IsOff = !visible;
            }
        }

        /// <summary>
        /// Does nothing when no layer matches the name, since Find then returns ObjectId.Null.
        /// </summary>
        public static void ChangeVisible(string layerName, Database db, Transaction tr, bool visible = true)
        {
            var layerId = Find(layerName, db, tr);
            if (!layerId.IsNull)
            {
                ChangeVisible(layerId, db, tr, visible);
            }
        }

        /// <summary>
        /// The return value is the layer's IsOff flag, so true means the layer is turned off.
        /// </summary>
        public static bool GetLayerIsOff(ObjectId layerId, Database db, Transaction tr)
        {
            var isOff = false;
            using (LayerTableRecord vLayerTableRec = tr.GetObject(layerId, OpenMode.ForWrite) as LayerTableRecord)
            {
                isOff = vLayerTableRec.IsOff;
            }

            return isOff;
        }
    }
}
