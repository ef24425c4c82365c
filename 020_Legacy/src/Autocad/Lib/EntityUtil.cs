/*
 * Erases drawing objects, or shows and hides them, by ObjectId inside a transaction the caller
 * supplies. The collection methods loop over their ids and hand each one to the single-id method.
 * Every object is opened for write, so the caller's transaction must be active, and the changes
 * are kept or dropped when that transaction ends.
 */
using Autodesk.AutoCAD.DatabaseServices;

namespace Legacy.Autocad.Lib
{
    public static class EntityUtil
    {
        public static void EraseEntity(ObjectId id, Transaction tr)
        {
            using (var obj = tr.GetObject(id, OpenMode.ForWrite))
            {
                obj.Erase();
            }
        }

        /// <summary>
        /// Each element is cast to ObjectId, so the collection must hold only ids.
        /// </summary>
        public static void EraseEntities(ObjectIdCollection idCollection, Transaction tr)
        {
            foreach (var id in idCollection)
            {
                EraseEntity((ObjectId)id, tr);
            }
        }

        /// <summary>
        /// The id must refer to an Entity, because the cast uses `as` and its Visible property is
        /// set. Passing false hides the entity without erasing it.
        /// </summary>
        public static void ShowEntity(ObjectId id, Transaction tr, bool show = true)
        {
            using (var obj = tr.GetObject(id, OpenMode.ForWrite))
            {
                (obj as Entity).Visible = show;
            }
        }
        public static void ShowEntities(ObjectIdCollection idCollection, Transaction tr, bool show = true)
        {
            foreach (var id in idCollection)
            {
                ShowEntity((ObjectId)id, tr, show);
            }
        }
    }
}
