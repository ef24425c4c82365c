// Stand-in for Map 3D's project (Autodesk.Gis.Map.Project.ProjectModel): one per drawing, holding its object
// data tables, the utility object and the coordinate system code.
using System.Runtime.CompilerServices;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Gis.Map.Project
{
    public class ProjectModel
    {
        static readonly ConditionalWeakTable<Database, ProjectModel> projects = new ConditionalWeakTable<Database, ProjectModel>();
        internal static ProjectModel Of(Database db) => projects.GetValue(db, d => new ProjectModel(d));
        ProjectModel(Database db) { ODTables = new ObjectData.Tables(db); }
        public ObjectData.Tables ODTables { get; }
        public Utilities.MapUtility MapUtility { get; } = new Utilities.MapUtility();
        public string Projection { get; set; } = "";
    }
}

namespace Autodesk.Gis.Map
{
    public partial class MapApplication
    {
        /// <summary>The project of the active drawing.</summary>
        public Project.ProjectModel ActiveProject => Project.ProjectModel.Of(
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Database ?? HostApplicationServices.WorkingDatabase);
    }
}
