/*
 * Measures the 2D extents that a string would occupy when drawn in the working drawing's Standard
 * text style at a chosen height. The style record is read inside a short transaction and copied
 * into a graphics-interface text style. The caller's height is then applied on top before the
 * string is measured.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using System;

namespace AeccCustomDraw.Common
{
    public class CADCommon
    {
        [System.Runtime.InteropServices.DllImport("accore.dll",
  ExactSpelling = true, CharSet = System.Runtime.InteropServices.CharSet.Unicode,
  EntryPoint = "?acdbAngToS@@YAHNHHPEA_W_K@Z",
  CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
        public static extern PromptStatus AcdbAngToS(double v, int unit, int prec, System.Text.StringBuilder str, UIntPtr nBufLen);
        [System.Runtime.InteropServices.DllImport("acdb24.dll",
            EntryPoint = "?fromAcDbTextStyle@@YA?AW4ErrorStatus@Acad@@AEAVAcGiTextStyle@@PEB_W@Z",
            CharSet = System.Runtime.InteropServices.CharSet.Unicode,
            CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
        public static extern Autodesk.AutoCAD.Runtime.ErrorStatus FromAcDbTextStyle(IntPtr style, string styleName);
        /// <summary>
        /// Used as the key for the text style table lookup, so the drawing needs a text style
        /// record with this name.
        /// </summary>
        private const string StyleNameStandard = "Standard";

        /// <summary>
        /// Extents of text at textHeight in the drawing's Standard text style. The graphics text
        /// style is filled from the Standard text style record through the managed API.
        /// </summary>
        public static Extents2d FromAcDbTextStyleAndExtents(string text, double textHeight)
        {
            Autodesk.AutoCAD.GraphicsInterface.TextStyle style = new Autodesk.AutoCAD.GraphicsInterface.TextStyle();
            Database db = HostApplicationServices.WorkingDatabase;
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                // Opened for read only, because the record is just copied into the graphics style.
                TextStyleTable table = (TextStyleTable)tr.GetObject(db.TextStyleTableId, OpenMode.ForRead);
                // This copies the record's font and other settings, including its own height, into
                // the graphics style.
                style.FromTextStyleTableRecord(table[StyleNameStandard]);
                tr.Commit();
            }
            // Set after the copy, so textHeight replaces whatever height the Standard record
            // carries.
            style.TextSize = textHeight;
            return style.ExtentsBox(text, true, false, null);
        }

    }
}
