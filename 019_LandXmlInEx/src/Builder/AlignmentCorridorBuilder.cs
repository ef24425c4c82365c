using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Legacy.WPF;

namespace LandXmlInEx.Builder;

/// <summary>
/// Declares nothing beyond the base builder.
/// </summary>
class AlignmentCorridorBuilder : Builder<AlignmentCorridorBuilder>
{
   public AlignmentCorridorBuilder() { }
}
