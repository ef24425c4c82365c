// Stand-in for AutoCAD's sub-entity paths (AcDbMgd FullSubentityPath, SubentityId) and the sub-objects of a
// selection (AcMgd SelectedSubObject): a selected object answers GetSubentities with the path to itself.
using System;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum SubentityType { Null = 0, Face = 1, Edge = 2, Vertex = 3 }

    public struct SubentityId
    {
        public SubentityId(SubentityType type, IntPtr index) { Type = type; IndexPtr = index; }
        public SubentityType Type { get; }
        public IntPtr IndexPtr { get; }
    }

    public struct FullSubentityPath
    {
        readonly ObjectId[] ids;
        public FullSubentityPath(ObjectId[] ids, SubentityId subentityId) { this.ids = ids?.ToArray() ?? new ObjectId[0]; SubentId = subentityId; }
        public SubentityId SubentId { get; }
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
            new[] { new SelectedSubObject(new FullSubentityPath(new[] { ObjectId }, new SubentityId(SubentityType.Null, IntPtr.Zero))) };
    }
}
