// Stand-in for Civil 3D's ActiveX surfaces (Autodesk.AECC.Interop.Land: AeccSurfaces, AeccSurface,
// AeccTinSurface, AeccSurfaceType): ImportXML reads the surfaces of a LandXML file into
// TIN surfaces of the drawing.
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;

namespace Autodesk.AECC.Interop.Land
{
    public enum AeccSurfaceType { aeccTinSurface = 1, aeccGridSurface = 2, aeccTinVolumeSurface = 3, aeccGridVolumeSurface = 4 }

    public interface IAeccSurface
    {
        AeccSurfaceType Type { get; }
    }
    public interface AeccSurface : IAeccSurface { }
    public interface AeccTinSurface : AeccSurface { }

    public interface IAeccSurfaces
    {
        /// <summary>Reads the LandXML file's surfaces; returns the first.</summary>
        AeccSurface ImportXML(string fileName);
    }
    public interface AeccSurfaces : IAeccSurfaces { }

    public class AeccSurfacesStandIn : AeccSurfaces
    {
        readonly Database db;
        public AeccSurfacesStandIn(Database db) { this.db = db; }
        public AeccSurface ImportXML(string fileName)
        {
            var ids = TinSurface.CreateFromLandXml(db, fileName);
            return ids.Count == 0 ? null : new AeccSurfaceStandIn((Surface)ids[0].GetObject(OpenMode.ForRead));
        }
    }

    public class AeccSurfaceStandIn : AeccTinSurface
    {
        public AeccSurfaceStandIn(Surface s) { Surface = s; }
        public Surface Surface { get; }
        public AeccSurfaceType Type => Surface is TinSurface ? AeccSurfaceType.aeccTinSurface : Surface is GridVolumeSurface ? AeccSurfaceType.aeccGridVolumeSurface
            : Surface is TinVolumeSurface ? AeccSurfaceType.aeccTinVolumeSurface : AeccSurfaceType.aeccGridSurface;
    }
}
