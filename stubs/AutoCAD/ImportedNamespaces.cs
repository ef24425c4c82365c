// Stand-in for AutoCAD namespaces that plug-ins import but use no type of (Autodesk.AutoCAD.GraphicsSystem,
// .Customization, .PlottingServices, .DatabaseServices.Filters): one type of each, so the namespace exists.
namespace Autodesk.AutoCAD.GraphicsSystem
{
    /// <summary>The graphics system manager (AcGsManager).</summary>
    public class Manager { }
}
namespace Autodesk.AutoCAD.Customization
{
    /// <summary>A customization (CUIx) file.</summary>
    public class CustomizationSection { }
}
namespace Autodesk.AutoCAD.PlottingServices
{
    /// <summary>Creates plot engines.</summary>
    public static class PlotFactory { }
}
namespace Autodesk.AutoCAD.DatabaseServices.Filters
{
    /// <summary>A spatial filter of a block reference (xclip).</summary>
    public class SpatialFilter { }
}
