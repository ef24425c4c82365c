// Stand-in for Civil 3D's surface styles (Autodesk.Civil.DatabaseServices.Styles.SurfaceStyle,
// SurfaceStyleCollection, DisplayStyle, SurfaceBoundaryStyle, SurfaceDisplayStyleType): which parts of a
// surface are shown, in plan and in model, kept with the style in the drawing.
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Newtonsoft.Json;

namespace Autodesk.Civil.DatabaseServices.Styles
{
    public enum SurfaceDisplayStyleType { Points = 0, Triangles = 1, Border = 2, MajorContour = 3, MinorContour = 4, UserContours = 5, Gridded = 6, Directions = 7, Elevations = 8, Slopes = 9, SlopeArrows = 10, Watersheds = 11 }

    /// <summary>Whether one component of a surface style is shown (the host's DisplayStyle of a surface style).</summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class SurfaceComponentDisplay
    {
        [JsonProperty] public bool Visible { get; set; } = true;
    }

    [JsonObject(MemberSerialization.OptIn)]
    public class SurfaceBoundaryStyle
    {
        [JsonProperty] public bool DisplayExteriorBoundaries { get; set; } = true;
        [JsonProperty] public bool DisplayInteriorBoundaries { get; set; } = true;
    }

    public class SurfaceStyle : StyleBase
    {
        [JsonProperty] internal Dictionary<SurfaceDisplayStyleType, SurfaceComponentDisplay> Plan { get; set; } = new Dictionary<SurfaceDisplayStyleType, SurfaceComponentDisplay>();
        [JsonProperty] internal Dictionary<SurfaceDisplayStyleType, SurfaceComponentDisplay> Model { get; set; } = new Dictionary<SurfaceDisplayStyleType, SurfaceComponentDisplay>();
        [JsonProperty] public SurfaceBoundaryStyle BoundaryStyle { get; set; } = new SurfaceBoundaryStyle();
        public SurfaceComponentDisplay GetDisplayStylePlan(SurfaceDisplayStyleType t) => Plan.TryGetValue(t, out var d) ? d : Plan[t] = new SurfaceComponentDisplay();
        public SurfaceComponentDisplay GetDisplayStyleModel(SurfaceDisplayStyleType t) => Model.TryGetValue(t, out var d) ? d : Model[t] = new SurfaceComponentDisplay();
    }

    public class SurfaceStyleCollection : StyleCollectionBase<SurfaceStyle> { public SurfaceStyleCollection(Database db) : base(db) { } }

    public partial class StylesRoot
    {
        public SurfaceStyleCollection SurfaceStyles => new SurfaceStyleCollection(db);
    }
}
