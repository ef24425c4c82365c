/*
 * Data-only record adding integer layout values and the string strData to DMRecord.
 */
namespace DMOut.Common
{
    public class TextRec : DMRecord
    {
        public int TateYoko;
        public int strAngle;
        public int strSize;
        public int strDist;
        public int LinWidth;
        public string strData;
    }
}
