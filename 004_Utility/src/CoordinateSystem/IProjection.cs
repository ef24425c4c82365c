/*
 * Declares get and set pairs for three coordinate-system code strings, plus a method that converts
 * one vector into another.
 */
namespace CoordinateSystem
{
    interface IProjection
    {
        string get_WorkSpaceCSCode();
        string get_DestCSCode();
        string get_SrcCSCode();
        void set_WorkSpaceCSCode(string cscode);
        void set_DestCSCode(string cscode);
        void set_SrcCSCode(string cscode);

        /// <summary>
        /// The interface itself does not tie the stored codes to this conversion.
        /// </summary>
        Utility.CMath.Vector3D TransformsPointToDest(Utility.CMath.Vector3D src);
    }
}
