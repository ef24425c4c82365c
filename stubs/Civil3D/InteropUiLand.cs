// Stand-in for Civil 3D's ActiveX application objects (Autodesk.AECC.Interop.UiLand: AeccApplication,
// AeccDocument), reached through AcadApplication.GetInterfaceObject("AeccXUiLand.AeccApplication.13.5",
// the 2023 release's ProgID only) and implemented over the managed stand-in's active document.
using System.Runtime.InteropServices;
using Autodesk.AECC.Interop.Land;

namespace Autodesk.AECC.Interop.UiLand
{
    public interface IAeccApplication
    {
        AeccDocument ActiveDocument { get; }
    }
    public interface AeccApplication : IAeccApplication { }

    public partial interface IAeccDocument
    {
        AeccSurfaces Surfaces { get; }
    }
    public interface AeccDocument : IAeccDocument { }

    [ProgId("AeccXUiLand.AeccApplication.13.5")]
    public class AeccApplicationStandIn : AeccApplication
    {
        public AeccDocument ActiveDocument => new AeccDocumentStandIn(Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database);
    }

    public partial class AeccDocumentStandIn : AeccDocument
    {
        readonly Autodesk.AutoCAD.DatabaseServices.Database db;
        public AeccDocumentStandIn(Autodesk.AutoCAD.DatabaseServices.Database db) { this.db = db; }
        public AeccSurfaces Surfaces => new AeccSurfacesStandIn(db);
    }
}
