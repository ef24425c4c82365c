// Stand-in for Civil 3D's alignment styles (Autodesk.Civil.DatabaseServices.Styles.AlignmentStyle and its
// collection): named style objects of the drawing.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Civil.DatabaseServices.Styles
{
    public class AlignmentStyle : StyleBase { }
    public class AlignmentStyleCollection : StyleCollectionBase<AlignmentStyle> { public AlignmentStyleCollection(Database db) : base(db) { } }

    public partial class StylesRoot
    {
        public AlignmentStyleCollection AlignmentStyles => new AlignmentStyleCollection(db);
    }
}
