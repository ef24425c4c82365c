// Stand-in for Civil 3D's Alignment.GetProfileIds (AeccDbMgd): the profiles whose alignment is this one.
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Civil.DatabaseServices
{
    public partial class Alignment
    {
        public ObjectIdCollection GetProfileIds() =>
            new ObjectIdCollection(Database.AllObjects.OfType<Profile>().Where(p => !p.IsErased && p.AlignmentId == ObjectId).Select(p => p.ObjectId).ToArray());
    }
}
