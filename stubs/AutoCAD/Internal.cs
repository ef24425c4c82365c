// Stand-in for Autodesk.AutoCAD.Internal.Utils (AcMgd): SelectObjects makes the objects the implied
// (pickfirst) selection of the active document, which the next command works on.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.Internal
{
    public static class Utils
    {
        public static void SelectObjects(ObjectId[] ids) =>
            ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.SetImpliedSelection(ids);
    }
}
