/*
 * Builds the fixed-width text lines of frame records A to F, each 84 characters wide when every
 * value fits its field. Each struct keeps only static fields, so callers assign them before
 * calling the matching Rec method, and the values stay shared across the process between calls.
 * Name-like fields are padded by their byte count from CommonUtil.GetStrByte, so a multibyte
 * character uses more of the width, while coordinate and number strings use PadLeft, which counts
 * characters. No value is ever truncated, so an oversized value pushes every later field right and
 * lengthens the line.
 */
namespace DMOut.Common
{
    public struct dmFrameA
    {
        public static string frmID;
		public static string frmName;
		public static int infoLevel;
		public static string titleName;
        public static int modifyNum = 0;
		public static int version = 1;
		public static int remtype = 0;

        /// <summary>
        /// Concatenates the fields in a fixed order; infoLevel is used as an index into
        /// DMOutConst.DMILevel, so it must fall within that array's bounds.
        /// </summary>
        public static string dmFrameARec()
        {
            string str  = string.Empty;
            str = "M ";
            str += frmID;

            int num;
            // If frmID already uses 8 or more bytes, no spaces are added, and the same holds for
            // the 20- and 30-byte fields below.
            if ((num = 8 - CommonUtil.GetStrByte(frmID)) > 0)
            {
              str += CommonUtil.SpaceGen(num);
            }
            str += frmName;
            if ((num = 20 - CommonUtil.GetStrByte(frmName)) > 0)
            {
                str += CommonUtil.SpaceGen(num);

            }
            //levelは情報密度を表現
            str += DMOutConst.DMILevel[infoLevel].PadLeft(5);
            str += titleName;
            if ((num = 30 - CommonUtil.GetStrByte(titleName)) > 0)
            {
                str += CommonUtil.SpaceGen(num);

            }
            // modifyNum is right-aligned in two characters, and version and remtype are unpadded,
            // so each keeps its width only while it stays within 0 to 99 and 0 to 9 respectively.
            str += modifyNum.ToString().PadLeft(2);
            str += version.ToString();
            str += remtype.ToString();
            // The widths add up to 84: 2 + 8 + 20 + 5 + 30 + 2 + 1 + 1 + 15.
            str += CommonUtil.SpaceGen(15);
            return str;
        }
    }

    public struct dmFrameB
    {
		public static string LowerLeft_X;
		public static string LowerLeft_Y;
		public static string UperRight_X;
		public static string UperRight_Y;
		public static int totalElm;
		public static int totalRec;
		public static int CorUnit;
		public static string UperLeft_X;
		public static string UperLeft_Y;
		public static string LowerRight_X;
		public static string LowerRight_Y;

        /// <summary>
        /// All eight coordinate strings must be set before the call, because PadLeft on a null
        /// string throws NullReferenceException; each one is right-aligned in 7 characters.
        /// </summary>
        public static string dmFrameBRec()
        {
            string text = string.Empty + LowerLeft_X.PadLeft(7);
            text += LowerLeft_Y.PadLeft(7);
            text += UperRight_X.PadLeft(7);
            text += UperRight_Y.PadLeft(7);
            text += CommonUtil.SpaceGen(3);
            text += totalElm.ToString().PadLeft(6);
            text += totalRec.ToString().PadLeft(7);
            text += CorUnit.ToString().PadLeft(3);
            text += UperLeft_X.PadLeft(7);
            text += UperLeft_Y.PadLeft(7);
            text += LowerRight_X.PadLeft(7);
            text += LowerRight_Y.PadLeft(7);
            // The widths add up to 84: 4×7 + 3 + 6 + 7 + 3 + 4×7 + 9.
            text += CommonUtil.SpaceGen(9);
            return text;
        }
    }

    public struct dmFrameC
    {
        public static string dmFrameCRec()
        {
            // Record C is a blank line of 84 spaces.
            return CommonUtil.SpaceGen(84);
        }
    }

    public struct dmFrameD
    {
		public static string CreDate = "0000";
		public static string SuvDate = "0000";
		public static string Course = "0";
		public static int RecNum = 0;
		public static string InpEqu;
		public static string SuvNum;
		public static int SokCode;
		public static int frmCode = 0;
		public static int CnvCode = 0;

        /// <summary>
        /// RecNum, SokCode, frmCode and CnvCode are written without padding, so the line is 84 wide
        /// (4 + 4 + 1 + 1 + 30 + 30 + 1 + 1 + 1 + 11) only while each of them is a single digit.
        /// </summary>
        public static string dmFrameDRec()
        {
            string str = string.Empty;
            str += CreDate;
            str += SuvDate;
            str += Course;
            str += RecNum.ToString();
            str += InpEqu;
            int num;
            if ((num = 30 - CommonUtil.GetStrByte(InpEqu)) > 0)
            {
                str += CommonUtil.SpaceGen(num);
            }
            str += SuvNum;
            if ((num = 30 - CommonUtil.GetStrByte(SuvNum)) > 0)
            {
                str += CommonUtil.SpaceGen(num);
            }
            str += SokCode.ToString();
            str += frmCode.ToString();
            str += CnvCode.ToString();
            str += CommonUtil.SpaceGen(11);
            return str;
        }
    }

    public struct dmFrameE
    {
        public static string WrkName;
        public static string LowerLeft_X;
        public static string LowerLeft_Y;
        public static string UperRight_X;
        public static string UperRight_Y;
        public static string UperLeft_X;
        public static string UperLeft_Y;
        public static string LowerRight_X;
        public static string LowerRight_Y;

        /// <summary>
        /// WrkName is padded to 40 bytes, and the eight coordinates are right-aligned in 4
        /// characters each, giving 40 + 32 + 12 = 84.
        /// </summary>
        public static string dmFrameERec()
        {
            string str = string.Empty;
            str += WrkName;
            int num;
            if ((num = 40 - CommonUtil.GetStrByte(WrkName)) > 0)
            {
                str += CommonUtil.SpaceGen(num);
            }
            str += LowerLeft_X.PadLeft(4);
            str += LowerLeft_Y.PadLeft(4);
            str += UperRight_X.PadLeft(4);
            str += UperRight_Y.PadLeft(4);
            str += UperLeft_X.PadLeft(4);
            str += UperLeft_Y.PadLeft(4);
            str += LowerRight_X.PadLeft(4);
            str += LowerRight_Y.PadLeft(4);
            str += CommonUtil.SpaceGen(12);
            return str;
        }
    }

    public struct dmFrameF
    {
        public static string dmFrameFRec()
        {
            // Record F is also a blank line of 84 spaces.
            return CommonUtil.SpaceGen(84);
        }
    }

}
