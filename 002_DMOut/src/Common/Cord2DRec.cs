/*
 * Data-only record extending DMRecord with a six-element dmPonit2D array.
 */
namespace DMOut.Common
{
    public class Cord2DRec : DMRecord
    {
        public dmPonit2D[] Crd2 = new dmPonit2D[6];
    }
}
