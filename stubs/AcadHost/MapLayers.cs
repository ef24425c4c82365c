// The host's view of the current Map's layers (Map 3D's Display Manager): MAPLAYERS prints each layer of
// the current Map with its group, feature class and feature source.
using Autodesk.AutoCAD.Runtime;
using Autodesk.Gis.Map.Platform;
using OSGeo.MapGuide;

namespace AcadHost
{
    public static class MapLayers
    {
        [CommandMethod("MAPLAYERS")]
        public static void List()
        {
            var map = AcMapMap.GetCurrentMap();
            foreach (MgLayerGroup g in map.GetLayerGroups()) Host.Current.Output.WriteLine("Group " + g.Name);
            foreach (MgLayerBase l in map.GetLayers())
                Host.Current.Output.WriteLine("Layer " + l.Name + " group=" + (l.GetGroup()?.Name ?? "-") + " class=" + l.GetFeatureClassName() + " source=" + l.GetFeatureSourceId());
        }
    }
}
