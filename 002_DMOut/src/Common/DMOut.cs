namespace DMOut.Common
{
    /// <summary>
    /// Property フレーム固有の内容
    /// </summary>
    public struct DWGProp
    {
        /// <summary>
        /// 枠外名
        /// </summary>
        static public bool Exist;
		// 05/22 追加
        public static string frmID;
        public static string frmName;

        public static string infoLevel;  // 03:国土基本情報,10:地図情報レベル10,50:地図情報レベル500
        public static string titleNmae;
        // 2 枠修正番号	（注）        00
        public static string modifyNum;
        public static string version;   // 5.0.04 / 5.1.05	（必須入力項目）

        // 左下座標(X軸方向 - Y軸方向)
        // "0012345012345"
        // 12345.12 - 01234.12
        // つまり左下点が(12345.12,01234.12)となる。なお、高さ情報は0。
        public static string strLL;
        // 右上座標(X軸方向 - Y軸方向)
        // "0012345012345"
        // 12345.12 - 01234.12
        // つまり右上点が(12345.12,01234.12)となる。
        public static string strUR;
        // 座標単位	座標の数値の単位を％２で行います
        //  (注)国土基本情報の座標単位が0.01だが、従来で0.001になっているので
        //  (注)都市モデル情報の座標単位が0.01だが、従来で0.001になっているので
        public static string CurUnit;

        // 作成期日（半角数字6桁
        // cre_date  074_0-2 74年 作成月日(月日)
        public static string CreDate ;

        //最終更新日付				(半角数字6桁)
        //スタイルファイルパス S023-9　23年 更新月日(月日)
        public static string SuvDate ;

        // 図面コースコード
        // course= 019_0-5 コースコード
        public static string Course;

        //千単位最大レコード番号
        // recnum= 002_8-9 千単位最大レコード番号
        public static string RecNum;

        // 入力機器					（注）
        public static string InpEqu;

        //測量	（注）
        public static string SuvNum;
        //測量機関コード			（半角数字4桁）
        public static string SokCode;
        //formcode 図面タイプ 04
        //1:600×1000(調整平均座標値)
        //2:600×1000(調整Ｘ．000～Ｙ．000座標値)
        //3:600×1000(調整Ｘ．999～Ｙ．999座標値)
        //5:511×511(調整平均座標値)
        //6:511×511(調整Ｘ．000～Ｙ．000座標値)
        //7:511×511(調整Ｘ．999～Ｙ．999座標値)
        //9:任意フレーム
        //11:600×1000(名称平均座標値)
        //12:600×1000(名称平均Ｘ．000～Ｙ．000座標値)
        //13:600×1000(名称平均Ｘ．999～Ｙ．999座標値)	(注)
        // 17:511×511(名称平均座標値)
        // 18:511×511(名称平均Ｘ．000～Ｙ．000座標値)
        // 19:511×511(名称平均Ｘ．999～Ｙ．999座標値)	(注)
        // 21:5000×5000(調整平均座標値)	(注)
        // 22:5000×5000(調整Ｘ．000～Ｙ．000座標値)	(注)
        // 23:5000×5000(調整Ｘ．999～Ｙ．999座標値)	(注)
        // 25:5000×5000(名称平均座標値)	(注)
        // 26:5000×5000(名称平均Ｘ．000～Ｙ．000座標値)	(注)
        // 27:5000×5000(名称平均Ｘ．999～Ｙ．999座標値)	(注)	gcode 0
        public static string frmCode;

        // 変換ソフトコード	符号化プログラム会社コード+符号化プログラムコード
        public static string CnvCode;

        /// <summary>
        /// 作業名	（注）
        /// 全角のみ
        /// ^ または $ で始まってたらフォントがあれば
        /// 指定書体、なければMSP明朝で代用する
        /// </summary>
        public static string WrkName;
		// 左下座標,右上座標の文字列加算した文字列をBYTE型ポインタでわたす
		// 都市情報または国土基本情報かによって切り替え
		public static string strHasLL;
		public static string strHasUR;

    }

    /// <summary>
    /// 枠左下座標値
    /// </summary>
    public struct FrameOrg
    {
        /// <summary>
        /// X座標値
        /// </summary>
        static public double Xcor;
        /// <summary>
        /// Y座標値
        /// </summary>
        static public double Ycor;
    }

    /// <summary>
    /// 2D点
    /// </summary>
    public struct dmPonit2D
    {
        /// <summary>
        /// X座標値
        /// </summary>
        public int Xcor;
        /// <summary>
        /// Y座標値
        /// </summary>
        public int Ycor;
    }

    /// <summary>
    /// 3D点
    /// </summary>
    public struct dmPonit3D
    {
        /// <summary>
        /// X座標値
        /// </summary>
        public int Xcor;
        /// <summary>
        /// Y座標値
        /// </summary>
        public int Ycor;
        /// <summary>
        /// 標高値
        /// </summary>
        public int Elv;
    }
}       // DMOut.Common
