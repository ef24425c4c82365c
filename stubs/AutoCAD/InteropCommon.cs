// Stand-in for the AutoCAD ActiveX database interfaces (Autodesk.AutoCAD.Interop.Common: AcadDatabase,
// IAcadDatabase), reached through AcadDocument.Database; the managed Database is that object.
namespace Autodesk.AutoCAD.Interop.Common
{
    public interface IAcadDatabase { }
    public interface AcadDatabase : IAcadDatabase { }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Database : Interop.Common.AcadDatabase { }
}
