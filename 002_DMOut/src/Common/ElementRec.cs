/*
 * Data-only record extending DMRecord with a flat set of public string and integer fields and no
 * behaviour; other code fills them in and reads them back.
 */
namespace DMOut.Common
{
    public class ElementRec : DMRecord
    {
        public string RecType;
		public string LayCode;
		public string ObjCode;
		public string RegCode;
		public string InfCode;
		public int ElmId;
		public int Level;
		public string FigTyp;
		public int RealTyp;
		public int PrcType;
		public int DscType;
		public string TryType;
		public string DivType;
		public int DatNum;
		public int RecNum;
		public int Xcor;
		public int Ycor;
		public int AttNum;
		public int AttTyp;
		public string AttFormat;
		public string dateYM;
        public int IdRepeat;
    }
}
