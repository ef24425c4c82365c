// Stand-in for AutoCAD's sub-entity paths (AcDbMgd FullSubentityPath) and the sub-objects of a
// selection (AcMgd SelectedSubObject): a selected object answers GetSubentities with the path to itself.
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public struct FullSubentityPath
    {
        readonly ObjectId[] ids;
        public FullSubentityPath(ObjectId[] ids) { this.ids = ids?.ToArray() ?? new ObjectId[0]; }
        public ObjectId[] GetObjectIds() => ids?.ToArray() ?? new ObjectId[0];
    }
}

namespace Autodesk.AutoCAD.EditorInput
{
    public class SelectedSubObject
    {
        public SelectedSubObject(FullSubentityPath path) { FullSubentityPath = path; }
        public FullSubentityPath FullSubentityPath { get; }
    }

    public partial class SelectedObject
    {
        /// <summary>The picked object as its own sub-entity path.</summary>
        public SelectedSubObject[] GetSubentities() =>
            new[] { new SelectedSubObject(new FullSubentityPath(new[] { ObjectId })) };
    }
}
