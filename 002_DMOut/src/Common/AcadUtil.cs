/*
 * Turns drawing values from the active AutoCAD document into fixed-width text records. Plan
 * coordinates are made relative to the FrameOrg origin and scaled by dmFrameB.CorUnit into
 * integers. Group headers, element records, 3D and 2D coordinate records and text records are each
 * reset by an Init method and then rendered to a string by a matching builder. The coordinate Init
 * methods mark unused slots with X = -999999, and the builders stop at the first marked slot and
 * pad the rest with spaces. Editor messages, command sending, selection by layer, angle conversion
 * and lenient integer parsing are wrapped here too.
 */
using System;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;
using acApp=Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace DMOut.Common
{
    /// <summary>
    /// Acad関連ユーティリティクラス
    /// </summary>
    public sealed class AcadUtil
	{

		public static int m_status;

		const double geoeps = 0.001;         //Fuzzy幾何計算用微小寸法
		const double angeps = 0.01;          //Fuzzy角度計算用微小角度


		/// <summary>
		/// 文字列出力関数
		/// </summary>     
		///<param name="msg">出力文字</param>
		public static void ShowMsg(string msg)
		{
		    AcadEditor.WriteMessage(msg);
		}

		//AcadAppにはEditorプロパティはないので不足分を追加する。
		public static Editor AcadEditor
		{
			get
			{
                // Read on every access, so it follows whichever document is currently active; with
                // no active document, MdiActiveDocument is null and this throws.
                return  acApp.DocumentManager.MdiActiveDocument.Editor;
			}
		}

		/// <summary>
		/// コマンドを送る
		/// </summary>
		///<param name="cmd">送られる文字</param>
		///<returns>True=正常終了</returns>
		public static bool SendCommand(string cmd)
		{

			try
			{
				var Doc = acApp.DocumentManager.MdiActiveDocument;
                // Queues the string on the active document rather than running it at once,
                // activating the document and echoing the command; true only means that queuing
                // raised no exception.
                Doc.SendStringToExecute(cmd, true, false, true);
				return true;
			}

			catch(Exception ex)
			{
				// Failures are shown on the command line and turned into false rather than
				// rethrown.
				ShowMsg( ex.Message );
				return false;
			}

		}

		/// <summary>
		/// レイヤ名を検索して、選択セットを返す
		/// </summary>
		/// <param name="LayName">レイヤ名</param>
		public static SelectionSet LayerSS(string LayName)
		{
			SelectionSet ss = null;
            var ed = acApp.DocumentManager.MdiActiveDocument.Editor;
			// Filters on DXF group 8 (layer name), so SelectAll picks every entity on the named
			// layer in the whole drawing without prompting the user.
			TypedValue[] val=
			{
				new TypedValue((int)(DxfCode.LayerName),LayName)
			};
			var flt = new SelectionFilter(val);
		
			var prompt = ed.SelectAll(flt);

			// Any other status, such as no matching entities, leaves ss null, so callers must
			// check for null.
			if(prompt.Status == PromptStatus.OK)
				ss = prompt.Value;

			return ss;
		}

		/// <summary>
		/// 座標の整数値を取り出す
		/// </summary>
		/// <param name="xy">(XorY)</param>
		/// <param name="LocVal">座標変数</param>
		public static int GetLocVal(string xy, double LocVal)
		{	
			// Stays 0 when the axis string is not X, Y or Z, or when CorUnit is neither 1 nor 10,
			// so those cases look the same as a real coordinate of 0.
			int lv = 0;
            // These small biases are added before Math.Floor so that values lying just below a
            // unit boundary through floating-point error still land on it; eps goes with the 1000
            // scale and ang with the 100 scale.
            double eps = 0.0005, ang = 0.005;


            if (xy.Equals("X"))
			{
				if( dmFrameB.CorUnit == 1 )
                {
                    // Example: LocVal 12345.6789 with an X origin of 12000 gives (345.6789 +
                    // 0.0005) * 1000 = 345679.4, floored to 345679.
                    lv = (int)Math.Floor((LocVal - FrameOrg.Xcor + eps) * 1000.0);
                }
				else if( dmFrameB.CorUnit == 10 )
                {
                    // The same input at CorUnit 10 gives (345.6789 + 0.005) * 100 = 34568.39,
                    // floored to 34568.
                    lv = (int)Math.Floor((LocVal - FrameOrg.Xcor + ang) * 100.0);
                }
            }
			else if(xy.Equals("Y"))
			{
				if( dmFrameB.CorUnit == 1 )
                {
                    lv = (int)Math.Floor((LocVal - FrameOrg.Ycor + eps) * 1000.0);
                }
				else if( dmFrameB.CorUnit == 10 )
                {
                    lv = (int)Math.Floor((LocVal - FrameOrg.Ycor + ang) * 100.0);
                }
            }
			else if(xy.Equals("Z"))
			{
				// Z is not shifted by the frame origin, and negative heights get no bias, so Floor
				// moves them downward: -1.2345 at CorUnit 1 gives floor(-1234.5) = -1235.
				if( LocVal < 0.0 )
				{
					eps = 0.0;
					ang = 0.0;
				}
				if( dmFrameB.CorUnit == 1 )
                {
                    lv = (int)Math.Floor((LocVal + eps) * 1000.0);
                }
				else if( dmFrameB.CorUnit == 10 )
                {
                    lv = (int)Math.Floor((LocVal + ang) * 100.0);
                }
            }
			return lv;
		}

		/// <summary>
		/// 属性の標高値
		/// </summary>
		/// <param name="elv"></param>
		public static int GetAttElv(double elv)
		{
			// Positive elevations get a half-millimetre bias, so 12.3456 becomes floor(12346.1) =
			// 12346; zero and negative values are floored without bias, so -0.0004 becomes -1.
			if( elv > 0 )
			{
				return (int)Math.Floor((elv + 0.0005)* 1000.0);
			}

			return (int)Math.Floor(elv * 1000);
		}
		/// <summary>
		/// グループデータのヘッダーを初期化
		/// </summary>
		/// <param name="GHR"></param>
		public static void GHInit(ref GroupHeader GHR)
		{
			// Resets every count to 0 so the caller can increment them while collecting elements;
			// Code is left as it was and must be set before GroupHRec.
			GHR.RecID = "Grp";
			GHR.Exist = false;
			GHR.Level = 0;
			GHR.AllNum = 0;		//全要素数(ヘッダ含まず)。
			GHR.GrpNum = 0;		//グループ(面要素)数。
			GHR.SrfNum = 0;		//面要素数。
			GHR.LinNum = 0;		//線要素数。
			GHR.CirNum = 0;		//円要素数。
			GHR.ArcNum = 0;		//弧要素数。
			GHR.PntNum = 0;		//点要素数。
			GHR.DirNum = 0;		//ダイレクトレベル数。
			GHR.DscNum = 0;		//文字要素数。
			GHR.AttNum = 0;		//属性要素数。
			GHR.GrdTin = 0;		//Grridデータの三次元化指定。
			GHR.DigType = 0;		//デジタイズ方向指定。
		}

		/// <summary>
		/// 9～20～100
		/// </summary>
		///<param name="GHR">グループヘッダー</param>
		///<returns>グループヘッダー文字列</returns>
		public static string GroupHRec(ref GroupHeader GHR)
		{
			string GrpData = string.Empty;

			// Fields are joined in a fixed order, and PadLeft only pads: a count of 100000 in a
			// 5-column field lengthens the record and shifts every later column. GrdTin has no
			// padding, so it must be a single digit to keep the columns aligned.
			GrpData += "H "
				+ GHR.Code +  "  "	// 100〜101 コード 母都市情ディレクトリ＝"WM",国土基本情報ディレクトリ＝00
				+ "    "			// 102
				+ "   0"
				+ GHR.Level.ToString().PadLeft(2)           // 103〜102 レベル
				+ GHR.AllNum.ToString().PadLeft(5)		// 105〜109 全要素数(ヘッダ含まず)。
				+ GHR.GrpNum.ToString().PadLeft(5)		// 110〜104 グループ(面要素)数。
				+ GHR.SrfNum.ToString().PadLeft(5)		// 115〜119 面要素数。
				+ GHR.LinNum.ToString().PadLeft(5)		//120〜124 線要素数。
				+ GHR.CirNum.ToString().PadLeft(5)		//125〜129 円要素数。
				+ GHR.ArcNum.ToString().PadLeft(5)		//130〜134 弧要素数。
				+ GHR.PntNum.ToString().PadLeft(5)		//135〜139 点要素数。
				+ GHR.DirNum.ToString().PadLeft(5)		//140〜144 ダイレクトレベル数。
				+ GHR.DscNum.ToString().PadLeft(5)		//145〜149 文字要素数。
				+ GHR.AttNum.ToString().PadLeft(5)		//150〜154 属性要素数。
				+ GHR.GrdTin.ToString() 	//155 Grridデータの三次元化指定。
				+ "0000" 	// 156〜158 予備
				+ "0000" 	// 159〜161 予備
				+ "0000" 	// 162〜164 予備
				+ " 3"		// 165〜166 デジタイズ方向指定。
				+ " "; 	// 167 予備
			return GrpData;
		}

		/// <summary>
		/// 10～20 ～73
		/// </summary>
		///<param name="ERec">要素レコード</param>
		public static void ElRInit(ref ElementRec ERec)
		{
			// Sets defaults for one element record; RecType, LayCode, ObjCode, FigTyp and DivType
			// are not touched here and must be set by the caller before ElmRec.
			ERec.RecID			= "Elm";	//11
			ERec.RegCode		= "  ";		//13-14
			ERec.InfCode		= "    ";	//15-18
			ERec.ElmId 			= 0;		//19 - 22 0000～9999
			ERec.Level			= 0;		//23 - 24
			ERec.RealTyp		= 0;		//27 - 26 実要素(0:点、1:線、2:面)
			ERec.PrcType		= 0;		//27 - 28 模様指定。
			ERec.DscType		= 0;		//29
			ERec.TryType		= " 0";		//30 - 31
			ERec.DatNum			= 0;	 	//32 - 35
			ERec.RecNum			= 0;		//36 - 39
			ERec.Xcor			= 0;		//40 - 46
			ERec.Ycor			= 0;		//48 - 53
			ERec.AttNum 		= 0;		//55 - 61
			ERec.AttTyp			= 0;		//63 - 64
			ERec.AttFormat		= "       ";//63 - 64
			ERec.dateYM			= "0000";	//68 - 70
			ERec.IdRepeat 		= 1;		//72 - 73 [000] :予約

		}
		public static string ElmRec(ref ElementRec ERec)
        {
            // String fields are appended as they are, so their lengths must already match their
            // columns; numeric fields are right-aligned with PadLeft.
            var sbER = new System.Text.StringBuilder();
            sbER.Append(ERec.RecType);        // 1
			sbER.Append(ERec.LayCode);   //2-5
			sbER.Append(ERec.ObjCode);   //6-7
			sbER.Append(ERec.RegCode);           // 8-9
			sbER.Append(ERec.InfCode);  // 10-13
			sbER.Append(ERec.ElmId.ToString().PadLeft(4));   // 14-17
			sbER.Append(ERec.Level.ToString().PadLeft(2));   // 18-19
			sbER.Append(ERec.FigTyp);         // 20 画像は2
            sbER.Append(ERec.RealTyp.ToString());       // 21-21
            sbER.Append(ERec.PrcType.ToString().PadLeft(2));       // 24-25 Sの値がある場合
            sbER.Append(ERec.DscType.ToString());       // 26-26
            sbER.Append(ERec.TryType);         	// 27-28
            sbER.Append(ERec.DivType);
			sbER.Append(ERec.DatNum.ToString().PadLeft(4));       	// 29-32
			sbER.Append(ERec.RecNum.ToString().PadLeft(4));       // 33-36
			sbER.Append(ERec.Xcor.ToString().PadLeft(7));       	// 37-43
			sbER.Append(ERec.Ycor.ToString().PadLeft(7));       	// 37-43
			// An attribute number of 0 means none and is written as seven blanks, not as a zero.
			if(ERec.AttNum==0)
			{
				sbER.Append(CommonUtil.SpaceGen(7));	//24-30
			}
			else
			{
				sbER.Append(ERec.AttNum.ToString().PadLeft(7));	//24-30
			}
			sbER.Append(ERec.AttTyp.ToString().PadLeft(2));        // 69-70
			sbER.Append(ERec.AttFormat);   // 71-72
			sbER.Append(ERec.dateYM);         // 73-76
			sbER.Append("0000");         // 77-76
			sbER.Append("0000");      // 78-80
			sbER.Append(CommonUtil.SpaceGen(6));      // 78-80
			// IdRepeat has no padding, so values above 9 add columns.
			sbER.Append(ERec.IdRepeat.ToString());      // 93
			return sbER.ToString();
		}
		/// <summary>
		/// 3レコード座標値の初期化
		/// </summary>
		///<param name="C3D"></param>
		public static void C3DRInit(ref Cord3DRec C3D)
		{
			C3D.RecID ="C3D";

			// Marks all four slots as unused; callers overwrite only the slots they fill, and
			// Crd3DRec stops at the first slot still marked.
			for( int i = 0; i < 4; i++ )
			{
				C3D.Cord[i].Xcor = -999999;
				C3D.Cord[i].Ycor = 0;
				C3D.Cord[i].Elv	= 0;
			}
		}

		/// <summary>
		/// 3Dレコード座標値
		/// </summary>
		///<param name="C3D"></param>
		///<returns>3Dレコード</returns>
		public static string Crd3DRec(ref Cord3DRec C3D)
		{
			string CData = string.Empty;

			// The first point is always written, even if it is still marked unused.
			CData += C3D.Cord[0].Xcor.ToString().PadLeft(7);
			CData += C3D.Cord[0].Ycor.ToString().PadLeft(7);
			CData += C3D.Cord[0].Elv.ToString().PadLeft(7);

			// Each early stop pads 21 spaces per missing point, so the record is 84 columns when
			// the values fit 7 digits; for example, two points give 42 characters plus 42 spaces.
			if( C3D.Cord[1].Xcor == -999999 )
			{
				CData += CommonUtil.SpaceGen( 63 );
				return CData;
			}

			CData += C3D.Cord[1].Xcor.ToString().PadLeft(7);
			CData += C3D.Cord[1].Ycor.ToString().PadLeft(7);
			CData += C3D.Cord[1].Elv.ToString().PadLeft(7);

			if( C3D.Cord[2].Xcor == -999999 )
			{
				CData += CommonUtil.SpaceGen( 42 );
				return CData;
			}

			CData += C3D.Cord[2].Xcor.ToString().PadLeft(7);
			CData += C3D.Cord[2].Ycor.ToString().PadLeft(7);
			CData += C3D.Cord[2].Elv.ToString().PadLeft(7);

			if( C3D.Cord[3].Xcor == -999999 )
			{
				CData += CommonUtil.SpaceGen( 21 );
				return CData;
			}

			CData += C3D.Cord[3].Xcor.ToString().PadLeft(7);
			CData += C3D.Cord[3].Ycor.ToString().PadLeft(7);
			CData += C3D.Cord[3].Elv.ToString().PadLeft(7);

			return CData;
		}

		/// <summary>
		/// 2レコード
		/// </summary>
		///<param name="C2D"></param>
		public static void C2DRInit(ref Cord2DRec C2D)
		{
			C2D.RecID ="C2D";

			// Six 2D slots, marked unused the same way as in C3DRInit.
			for( int i = 0; i < 6; i++ )
			{
				C2D.Crd2[i].Xcor = -999999;
				C2D.Crd2[i].Ycor = 0;
			}
		}

		/// <summary>
		/// 2Dレコード
		/// </summary>
		///<param name="C2D"></param>
		///<returns>2Dレコード</returns>
		public static string Crd2DRec(ref Cord2DRec C2D)
		{
			string CData = string.Empty;

			CData += C2D.Crd2[0].Xcor.ToString().PadLeft(7);
			CData += C2D.Crd2[0].Ycor.ToString().PadLeft(7);

			// Each point takes 14 columns, so a stop after k written points pads (6 - k) * 14
			// spaces to reach 84; one point gives 14 characters plus 70 spaces.
			if( C2D.Crd2[1].Xcor == -999999 )
			{
				CData += CommonUtil.SpaceGen( 70 );
				return CData;
			}

			CData += C2D.Crd2[1].Xcor.ToString().PadLeft(7);
			CData += C2D.Crd2[1].Ycor.ToString().PadLeft(7);

			if( C2D.Crd2[2].Xcor == -999999 )
			{
				CData += CommonUtil.SpaceGen( 56 );
				return CData;
			}

			CData += C2D.Crd2[2].Xcor.ToString().PadLeft(7);
			CData += C2D.Crd2[2].Ycor.ToString().PadLeft(7);

			if( C2D.Crd2[3].Xcor == -999999 )
			{
				CData += CommonUtil.SpaceGen( 42 );
				return CData;
			}

			CData += C2D.Crd2[3].Xcor.ToString().PadLeft(7);
			CData += C2D.Crd2[3].Ycor.ToString().PadLeft(7);

			if( C2D.Crd2[4].Xcor == -999999 )
			{
				CData += CommonUtil.SpaceGen( 28 );
				return CData;
			}

			CData += C2D.Crd2[4].Xcor.ToString().PadLeft(7);
			CData += C2D.Crd2[4].Ycor.ToString().PadLeft(7);

			if( C2D.Crd2[5].Xcor == -999999 )
			{
				CData += CommonUtil.SpaceGen( 14 );
				return CData;
			}

			CData += C2D.Crd2[5].Xcor.ToString().PadLeft(7);
			CData += C2D.Crd2[5].Ycor.ToString().PadLeft(7);

			return CData;
		}


		public static void TXRInit(ref TextRec TxR)
		{
			TxR.RecID="TXT";
            TxR.TateYoko=0;
            TxR.strAngle=0;
            TxR.strSize=0;
            TxR.strDist=0;
            TxR.LinWidth=0;
            TxR.strData = string.Empty;
		}
		//-29
		public static string TxtRec(ref TextRec TxR)
		{
			// Writes the numeric header fields right-aligned, then the text padded with spaces up
			// to 64 Shift_JIS bytes.
			string tData = string.Empty;

            tData += TxR.TateYoko.ToString();
            tData += TxR.strAngle.ToString().PadLeft(7);
            tData += TxR.strSize.ToString().PadLeft(5);
			//[60000:01/29追加]文字間(724:[MWSYAM_742])
            tData += TxR.strDist.ToString().PadLeft(5);

			//[60000:01/29追加]　線幅(+100)(724:[MWSYAM_742])
            tData += TxR.LinWidth.ToString().PadLeft(2);
            tData += TxR.strData;


			// Width is counted in Shift_JIS bytes, not characters, so "ABC" gets 61 spaces but
			// "ＡＢＣ" gets 58. Text longer than 64 bytes is not cut and lengthens the record.
			int tSpace=64-CommonUtil.GetStrByte( TxR.strData );
			if( tSpace > 0 )
			{
				tData += CommonUtil.SpaceGen( tSpace );
			}
			return tData;
		}



		/// <summary>
		/// Same layout as the overload above, but the text comes from strData and TxR.strData is
		/// ignored.
		/// </summary>
		public static string TxtRec(ref TextRec TxR,string strData)
		{
			string tData = string.Empty;
            tData += TxR.TateYoko.ToString();  // 1
            tData += TxR.strAngle.ToString().PadLeft(7); // 24-30
            tData += TxR.strSize.ToString().PadLeft(5); // 31-35
			//[60000:01/29追加]文字間(724:[MWSYAM_742])
            tData += TxR.strDist.ToString().PadLeft(5); // 36-40
			//[60000:01/29追加]　線幅(+100)(724:[MWSYAM_742])
            tData += TxR.LinWidth.ToString().PadLeft(2); // 41-42
			tData += strData;

			int tSpace = 64-CommonUtil.GetStrByte( strData );

			if( tSpace > 0 )
			{
				tData += CommonUtil.SpaceGen( tSpace );
			}
			return tData;
		}

		/// <summary>
		/// ラジアンを角度に変換する
		/// </summary>
		/// <param name="Rad"></param>
		/// <returns></returns>
		public static int RTD( double Rad )
		{
			// Rounds to the nearest whole degree and folds with %, so 2π gives 360 % 360 = 0. C# %
			// keeps the sign, so -π/2 gives -90, not 270.
			return (int)( Math.Floor( ( Rad * 180.0 / Math.PI ) + 0.5 ) % 360.0 );
		}

		/// <summary>
		/// 角度をラジアンに変換する
		/// </summary>
		/// <param name="Ang"></param>
		/// <returns></returns>
		public static double DTR( double Ang )
		{
			return Ang * Math.PI / 180.0;
		}

		/// <summary>
		///	TryParse関数によって文字変数を数値に変換
		/// </summary>
		public static int TryStrToInt(string s)
		{
			int num;
			// Null, empty or non-numeric input yields 0, the same result as the string "0".
			if (!int.TryParse(s, out num))
			{
				num = 0;// 初期値
			}
			return num;
		}

    }
}
