// Stand-in for Autodesk.Civil.DatabaseServices.Corridor (AeccDbMgd): a named corridor object of the drawing.
// The code only names the type; the host builds no corridor model.
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.Civil.DatabaseServices
{
    public class Corridor : Entity
    {
        protected override IEnumerable<Point3d> ExtentPoints() => Enumerable.Empty<Point3d>();
    }
}
