// The host's Map coordinate-system command: ADESETCRDSYS assigns the drawing's coordinate system (the Map
// project's Projection). Map shows a dialog; the stand-in asks for the code on the command line (an empty
// answer keeps the current one).
using Autodesk.AutoCAD.Runtime;
using Autodesk.Gis.Map;

namespace AcadHost
{
    public static class MapCoordinateSystem
    {
        [CommandMethod("ADESETCRDSYS")]
        public static void SetCoordinateSystem()
        {
            var project = HostMapApplicationServices.Application.ActiveProject;
            Host.Current.Output.Write("Coordinate system code <" + project.Projection + ">: ");
            var code = (Host.Current.NextLine() ?? "").Trim();
            Host.Current.Output.WriteLine(code);
            if (code.Length > 0) project.Projection = code;
        }
    }
}
