// Stand-in for Map 3D's Autodesk.Gis.Map.MapException and the error codes it carries (Autodesk.Gis.Map.Constants).
namespace Autodesk.Gis.Map.Constants
{
    public enum ErrorCode { OK = 0, ErrorInvalidArg = 1, ErrorObjectNotFound = 2, ErrorObjectAlreadyExists = 3 }
    /// <summary>Spelled here as 019 spells it (Map.Constants.OpenMode).</summary>
    public enum OpenMode { OpenForRead = 0, OpenForWrite = 1, OpenForReadAndReadShare = 2 }
}

namespace Autodesk.Gis.Map
{
    public class MapException : System.Exception
    {
        public MapException(Constants.ErrorCode code, string message) : base(message) { ErrorCode = (int)code; }
        public int ErrorCode { get; }
    }
}
