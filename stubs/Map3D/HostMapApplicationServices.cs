// Stand-in for Autodesk.Gis.Map (Map 3D 2023's ManagedMapApi): the Map application and its projects.
namespace Autodesk.Gis.Map
{
    public static class HostMapApplicationServices
    {
        public static MapApplication Application { get; } = new MapApplication();
    }

    public partial class MapApplication
    {
    }
}
