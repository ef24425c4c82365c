/*
 * Data-only record extending DMRecord with a four-element dmPonit3D array.
 */
namespace DMOut.Common
{
    public class Cord3DRec : DMRecord
    {
        public dmPonit3D[] Cord = new dmPonit3D[4];
    }
}
