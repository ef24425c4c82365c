/*
 * Data-only record extending DMRecord with an Exist flag, a Code, a Level and a row of integer
 * counters; it has no methods.
 */
namespace DMOut.Common
{
    public class GroupHeader : DMRecord
    {
		public bool Exist;
		public string Code;
		public int Level;
		public int AllNum;
		public int GrpNum;
		public int SrfNum;
		public int LinNum;
		public int CirNum;
		public int ArcNum;
		public int PntNum;
		public int DirNum;
        public int DscNum;
        public int AttNum;
        public int GrdTin;
        public int DigType;
    }
}
