/*
 * Looks up the ObjectIds of Civil 3D point styles and general curve label styles by name in the
 * active Civil document. Each method opens the style records in the caller's transaction and stops
 * at the first exact match.
 */
using Autodesk.AutoCAD.DatabaseServices;

namespace Legacy.Autocad.Lib
{
    public class StyleUtil
    {
        /// <summary>
        /// Names are compared with ==, which is case-sensitive. The ids come from the active Civil
        /// document, so tr should be a transaction on that document's database. When no style
        /// matches, ObjectId.Null is returned.
        /// </summary>
        public static ObjectId FindPointStyle(Transaction tr, string stylesFound)
        {
            ObjectId foundId = ObjectId.Null;

            foreach (ObjectId styleId in Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument.Styles.PointStyles)
            {
                Autodesk.Civil.DatabaseServices.Styles.PointStyle pointStyle = tr.GetObject(styleId, OpenMode.ForRead) as Autodesk.Civil.DatabaseServices.Styles.PointStyle;

                if (pointStyle.Name.ToString() == stylesFound)
                {
                    foundId = pointStyle.Id;

                    break;
                }
            }

            return foundId;
        }

        /// <summary>
        /// Only general curve label styles are searched, again by exact name. ObjectId.Null is
        /// returned when none matches.
        /// </summary>
        public static ObjectId FindLabelStyle(Transaction tr, string stylesFound)
        {
            ObjectId foundId = ObjectId.Null;

            foreach (ObjectId styleId in Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument.Styles.LabelStyles.GeneralCurveLabelStyles)
            {
                Autodesk.Civil.DatabaseServices.Styles.LabelStyle labelStyle = tr.GetObject(styleId, OpenMode.ForRead) as Autodesk.Civil.DatabaseServices.Styles.LabelStyle;

                if (labelStyle.Name.ToString() == stylesFound)
                {
                    foundId = labelStyle.Id;

                    break;
                }
            }

            return foundId;
        }
    }
}
