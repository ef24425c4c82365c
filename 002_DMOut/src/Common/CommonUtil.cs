/*
 * Helpers for fixed-width record output: counting Shift_JIS bytes and checking them against a
 * limit, building blank padding, and turning full-width digits and periods into half-width ones,
 * one character at a time.
 */
namespace DMOut.Common
{
    /// <summary>
    /// 共通ユーティリティクラス
    /// </summary>
    internal class CommonUtil
	{
		/// <summary>
		/// 文字列のバイト数が上限以下か判定する
		/// </summary>
		/// <param name="strData">対象文字列</param>
		/// <param name="iMax">最大バイト数</param>
		/// <returns>True=上限以下</returns>
		public static bool CheckStrByte(string strData, int iMax)
		{
			// Compares the Shift_JIS byte count with the limit, so iMax 4 accepts "ABCD" but
			// rejects "ＡＢＣ" (6 bytes).
			if( GetStrByte( strData ) > iMax )
			{
				return false;
			}
			return true;
		}

		/// <summary>
		/// 文字列のバイト数(Shift_JIS)を取得する
		/// </summary>
		/// <param name="strData">対象文字列</param>
		/// <returns>バイト数</returns>
		public static int GetStrByte(string strData)
		{
			// Full-width characters count as two bytes, so the result can exceed strData.Length.
			return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(strData);
		}

		/// <summary>
		/// 指定数の空白文字列を生成する
		/// </summary>
		/// <param name="n">空白数</param>
		/// <returns>空白文字列</returns>
		public static string SpaceGen(int n)
		{
			string spaces = string.Empty;
			// Returns an empty string when n is 0 or negative, so the padders can pass any
			// computed shortfall.
			for( int i = 0; i < n; i++ )
			{
				spaces += " ";
			}
			return spaces;
		}

		/// <summary>
		/// 文字列中の全角数字を半角に変換する
		/// </summary>
		/// <param name="strData">対象文字列</param>
		/// <returns>変換後文字列</returns>
		public static string GetNumericNarrowStr(string strData)
		{
			string narrow = string.Empty;
			for( int i = 0; i < strData.Length; i++ )
			{
				// Each one-character substring goes through GetNarrowNumeric, so "１２．５a" becomes
				// "12.5a"; null input throws on Length.
				narrow += GetNarrowNumeric( strData.Substring(i, 1) );
			}
			return narrow;
		}

		/// <summary>
		/// 全角数字1文字を半角に変換する
		/// </summary>
		/// <param name="strWideNumeric">対象文字</param>
		/// <returns>変換後文字</returns>
		public static string GetNarrowNumeric(string strWideNumeric)
		{
			// Anything other than a half- or full-width digit or period is returned unchanged.
			string narrow = strWideNumeric;
			switch( strWideNumeric )
			{
				case "0":
				case "０":
					narrow = "0";
					break;
				case "1":
				case "１":
					narrow = "1";
					break;
				case "2":
				case "２":
					narrow = "2";
					break;
				case "3":
				case "３":
					narrow = "3";
					break;
				case "4":
				case "４":
					narrow = "4";
					break;
				case "5":
				case "５":
					narrow = "5";
					break;
				case "6":
				case "６":
					narrow = "6";
					break;
				case "7":
				case "７":
					narrow = "7";
					break;
				case "8":
				case "８":
					narrow = "8";
					break;
				case "9":
				case "９":
					narrow = "9";
					break;
				case "．":
				case ".":
					narrow = ".";
					break;
			}
			return narrow;
		}
	}
}
