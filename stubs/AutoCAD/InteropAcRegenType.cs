// Stand-in for Autodesk.AutoCAD.Interop.Common.AcRegenType, the argument of AcadDocument.Regen.
namespace Autodesk.AutoCAD.Interop.Common
{
    public enum AcRegenType { acActiveViewport = 0, acAllViewports = 1 }
}
