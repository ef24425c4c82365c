// Stand-in for namespaces of Civil 3D's API (AeccDbMgd) that the code imports but takes nothing from:
// each holds one empty class so that the import resolves.
namespace Autodesk.Civil.DataShortcuts
{
    /// <summary>Data shortcuts (references to objects of other drawings); nothing of them is used here.</summary>
    public static class DataShortcuts { }
}

namespace Autodesk.Civil.Land
{
    /// <summary>Marks the namespace of Civil's land objects; nothing of it is used here.</summary>
    public static class LandNamespace { }
}
