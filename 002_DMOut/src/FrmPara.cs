/*
 * Fills a dialog with map frame data, checks it, and writes the drawing's entities to a DM file.
 * On load, the fields come from the drawing's custom properties, read into DWGProp; when those are
 * absent, they come from the static frame records. OK runs CheckFields, then SetFrame, then
 * WriteDM, in that order. SetFrame stores the input in dmFrameA–E and FrameOrg, and WriteDM and
 * ElementRecs then read those shared records. Each supported entity becomes an element record
 * followed by its coordinate or text records, and these are grouped under one header per group
 * code.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using DMOut.Common;
using DMOut.Windows.Forms;
using acApp = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace DMOut
{
	/// <summary>
	/// DM出力パラメータ入力ダイアログ
	/// 図郭の情報を入力し、OKで図面の要素をDMファイルに出力する
	/// </summary>
	public partial class FrmPara : Form
	{
		/// <summary>
		/// DM読込(009)が図面に格納するカスタムプロパティ名(DWGPropのフィールドと同じ順)
		/// </summary>
		static readonly string[] PropNames =
		{
			"図郭識別番号", "図郭名称", "地図情報レベル", "タイトル名", "修正回数", "バージョン",
			"左下座標", "右上座標", "座標値の単位", "作成年月", "現地調査年月", "撮影コース数",
			"撮影コースレコード数", "入力機器名", "公共測量承認番号", "測地成果識別コード",
			"図郭識別コード", "変換手法識別コード", "作業機関名", "端数左下", "端数右上"
		};

		/// <summary>
		/// バイト数を確認する入力欄と項目名
		/// </summary>
		readonly List<KeyValuePair<MaxByteLengthTextBox, string>> byteFields;

		/// <summary>
		/// 数値を入力する欄(全角数字は半角にする)
		/// </summary>
		readonly MaxByteLengthTextBox[] numFields;

		/// <summary>
		/// The two lookup lists are built after InitializeComponent because they hold the text
		/// boxes and copy label texts, which exist only once the designer code has run.
		/// </summary>
		public FrmPara()
		{
			InitializeComponent();
			// Both boxes of a corner share one label, so a byte-length error on either the X or
			// the Y box names that corner's label.
			byteFields = new List<KeyValuePair<MaxByteLengthTextBox, string>>()
			{
				Field(txtFrmID, label1), Field(txtFrmName, label2), Field(txtTitleName, label4),
				Field(txtVersion, label5), Field(txtLLX, label6), Field(txtLLY, label6),
				Field(txtURX, label7), Field(txtURY, label7), Field(txtCreDate, label9),
				Field(txtSuvDate, label10), Field(txtCourse, label11), Field(txtInpEqu, label12),
				Field(txtSuvNum, label13), Field(txtSokCode, label14), Field(txtFrmCode, label15),
				Field(txtCnvCode, label16), Field(txtWrkName, label17), Field(txtHasLLX, label18),
				Field(txtHasLLY, label18), Field(txtHasURX, label19), Field(txtHasURY, label19)
			};
			numFields = new MaxByteLengthTextBox[]
			{
				txtVersion, txtLLX, txtLLY, txtURX, txtURY, txtCreDate, txtSuvDate, txtCourse,
				txtSokCode, txtFrmCode, txtCnvCode, txtHasLLX, txtHasLLY, txtHasURX, txtHasURY
			};
		}

		/// <summary>
		/// Pairs a box with its label's current text, so the error message later uses the label
		/// text as it was when the form was constructed.
		/// </summary>
		static KeyValuePair<MaxByteLengthTextBox, string> Field(MaxByteLengthTextBox box, Label lbl)
		{
			return new KeyValuePair<MaxByteLengthTextBox, string>(box, lbl.Text);
		}

		/// <summary>
		/// 図面のカスタムプロパティ(無ければ既定値)で入力欄を埋める
		/// </summary>
		private void FrmPara_Load(object sender, EventArgs e)
		{
			// The level list must be filled before SelectedIndex is set below, because an index
			// into an empty combo box throws.
			cmbInfoLevel.Items.AddRange(DMOutConst.DMILevel);
			cmbCorUnit.Items.AddRange(new object[] { "1", "10" });

			ReadDWGProp();
			if (!DWGProp.Exist)
			{
				// 既定値は図郭レコードの値
				DWGProp.frmID = dmFrameA.frmID;
				DWGProp.frmName = dmFrameA.frmName;
				DWGProp.infoLevel = DMOutConst.DMILevel[dmFrameA.infoLevel];
				DWGProp.titleNmae = dmFrameA.titleName;
				DWGProp.version = dmFrameA.version.ToString();
				// Each coordinate is right-aligned in 7 characters so the two 7-wide slices below
				// recover it. For example, X "-12000" and Y "35000" give " -12000  35000", which
				// slices back to "-12000" and "35000".
				DWGProp.strLL = (dmFrameB.LowerLeft_X ?? "0").PadLeft(7) + (dmFrameB.LowerLeft_Y ?? "0").PadLeft(7);
				DWGProp.strUR = (dmFrameB.UperRight_X ?? "0").PadLeft(7) + (dmFrameB.UperRight_Y ?? "0").PadLeft(7);
				DWGProp.CurUnit = dmFrameB.CorUnit.ToString();
				DWGProp.CreDate = dmFrameD.CreDate;
				DWGProp.SuvDate = dmFrameD.SuvDate;
				DWGProp.Course = dmFrameD.Course;
				DWGProp.InpEqu = dmFrameD.InpEqu;
				DWGProp.SuvNum = dmFrameD.SuvNum;
				DWGProp.SokCode = dmFrameD.SokCode.ToString();
				DWGProp.frmCode = dmFrameD.frmCode.ToString();
				DWGProp.CnvCode = dmFrameD.CnvCode.ToString();
				DWGProp.WrkName = dmFrameE.WrkName;
				// The fraction corners use the same packing as the full corners, but 4 characters
				// wide, matching the 4-wide slices below.
				DWGProp.strHasLL = (dmFrameE.LowerLeft_X ?? "0").PadLeft(4) + (dmFrameE.LowerLeft_Y ?? "0").PadLeft(4);
				DWGProp.strHasUR = (dmFrameE.UperRight_X ?? "0").PadLeft(4) + (dmFrameE.UperRight_Y ?? "0").PadLeft(4);
			}

			txtFrmID.Text = Part(DWGProp.frmID, 0, 8);
			txtFrmName.Text = Part(DWGProp.frmName, 0, 20);
			// An unknown or missing level string gives -1 from IndexOf, so the first level is
			// selected instead.
			int lv = Array.IndexOf(DMOutConst.DMILevel, Part(DWGProp.infoLevel, 0, 5));
			cmbInfoLevel.SelectedIndex = lv < 0 ? 0 : lv;
			txtTitleName.Text = Part(DWGProp.titleNmae, 0, 30);
			txtVersion.Text = Part(DWGProp.version, 0, 1);
			txtLLX.Text = Part(DWGProp.strLL, 0, 7);
			txtLLY.Text = Part(DWGProp.strLL, 7, 7);
			txtURX.Text = Part(DWGProp.strUR, 0, 7);
			txtURY.Text = Part(DWGProp.strUR, 7, 7);
			// The unit combo holds only "1" and "10", so anything other than "10", including null
			// or empty, selects "1".
			cmbCorUnit.SelectedIndex = Part(DWGProp.CurUnit, 0, 3) == "10" ? 1 : 0;
			txtCreDate.Text = Part(DWGProp.CreDate, 0, 4);
			txtSuvDate.Text = Part(DWGProp.SuvDate, 0, 4);
			txtCourse.Text = Part(DWGProp.Course, 0, 1);
			txtInpEqu.Text = Part(DWGProp.InpEqu, 0, 30);
			txtSuvNum.Text = Part(DWGProp.SuvNum, 0, 30);
			txtSokCode.Text = Part(DWGProp.SokCode, 0, 1);
			txtFrmCode.Text = Part(DWGProp.frmCode, 0, 1);
			txtCnvCode.Text = Part(DWGProp.CnvCode, 0, 1);
			txtWrkName.Text = Part(DWGProp.WrkName, 0, 40);
			txtHasLLX.Text = Part(DWGProp.strHasLL, 0, 4);
			txtHasLLY.Text = Part(DWGProp.strHasLL, 4, 4);
			txtHasURX.Text = Part(DWGProp.strHasUR, 0, 4);
			txtHasURY.Text = Part(DWGProp.strHasUR, 4, 4);
		}

		/// <summary>
		/// 図面のカスタムプロパティを DWGProp に読み込む
		/// </summary>
		static void ReadDWGProp()
		{
			var db = acApp.DocumentManager.MdiActiveDocument.Database;
			var props = new Dictionary<string, string>();
			// Values that are not strings become null through the "as" cast.
			IDictionaryEnumerator en = db.SummaryInfo.CustomProperties;
			while (en.MoveNext())
			{
				props[(string)en.Key] = en.Value as string;
			}
			// The drawing counts as already holding DM properties when the first name, the frame
			// identifier, is present, whatever the other names hold.
			DWGProp.Exist = props.ContainsKey(PropNames[0]);
			string[] v = new string[PropNames.Length];
			for (int i = 0; i < PropNames.Length; i++)
			{
				// A missing name leaves its slot null, and Part turns null into an empty field.
				props.TryGetValue(PropNames[i], out v[i]);
			}
			DWGProp.frmID = v[0];
			DWGProp.frmName = v[1];
			DWGProp.infoLevel = v[2];
			DWGProp.titleNmae = v[3];
			DWGProp.modifyNum = v[4];
			DWGProp.version = v[5];
			DWGProp.strLL = v[6];
			DWGProp.strUR = v[7];
			DWGProp.CurUnit = v[8];
			DWGProp.CreDate = v[9];
			DWGProp.SuvDate = v[10];
			DWGProp.Course = v[11];
			DWGProp.RecNum = v[12];
			DWGProp.InpEqu = v[13];
			DWGProp.SuvNum = v[14];
			DWGProp.SokCode = v[15];
			DWGProp.frmCode = v[16];
			DWGProp.CnvCode = v[17];
			DWGProp.WrkName = v[18];
			DWGProp.strHasLL = v[19];
			DWGProp.strHasUR = v[20];
		}

		/// <summary>
		/// 文字列の一部(前後の空白を除く)。範囲外は空文字
		/// </summary>
		static string Part(string s, int start, int len)
		{
			// Null or a start past the end gives an empty string, so short or missing properties
			// leave boxes blank instead of throwing. For example, Part("ab", 0, 5) gives "ab" and
			// Part("ab", 3, 1) gives "".
			if (s == null || start >= s.Length)
			{
				return string.Empty;
			}
			return s.Substring(start, Math.Min(len, s.Length - start)).Trim();
		}

		private void btnFile_Click(object sender, EventArgs e)
		{
			using (var dlg = new SaveFileDialog())
			{
				dlg.Title = "DMファイルを指定";
				dlg.Filter = "DM(*.dm)|*.dm|全て(*.*)|*.*";
				dlg.FileName = txtFileName.Text;
				// Cancelling leaves the current file name unchanged.
				if (dlg.ShowDialog(this) == DialogResult.OK)
				{
					txtFileName.Text = dlg.FileName;
				}
			}
		}

		/// <summary>
		/// 入力を確認して図郭レコードを設定し、DMファイルを出力する
		/// </summary>
		private void btnOK_Click(object sender, EventArgs e)
		{
			lblMsg.Text = string.Empty;
			try
			{
				// Only the first problem found is shown, and the dialog stays open so the user can
				// correct it.
				string err = CheckFields();
				if (err != null)
				{
					lblMsg.Text = err;
					return;
				}
				// SetFrame must run before WriteDM, which reads dmFrameB.CorUnit for the arc
				// tolerance and writes dmFrameA–F.
				SetFrame();
				int num = WriteDM(txtFileName.Text);
				AcadUtil.ShowMsg("\nDMファイルを出力しました: " + txtFileName.Text + " (" + num + "要素)\n");
				DialogResult = DialogResult.OK;
				Close();
			}
			catch (System.Exception ex)
			{
				// Any failure while setting or writing is shown in the dialog rather than closing
				// it.
				lblMsg.Text = "DMOutエラー:" + ex.Message;
			}
		}

		/// <summary>
		/// 各欄のバイト数と数値を確認する
		/// </summary>
		/// <returns>エラー文字列(正常時null)</returns>
		string CheckFields()
		{
			foreach (var box in numFields)
			{
				// Full-width digits are narrowed before the byte check, so they are measured at
				// their half-width byte length.
				box.Text = CommonUtil.GetNumericNarrowStr(box.Text.Trim());
			}
			foreach (var f in byteFields)
			{
				if (!CommonUtil.CheckStrByte(f.Key.Text, f.Key.MaxByteLength))
				{
					return f.Value + "は" + f.Key.MaxByteLength + "バイト以内で入力してください。";
				}
			}
			foreach (var box in new[] { txtLLX, txtLLY, txtURX, txtURY })
			{
				double d;
				// Only the four corner coordinates must parse as double here, which lets SetFrame
				// call double.Parse on them without failing.
				if (!double.TryParse(box.Text, out d))
				{
					return "座標値を数値で入力してください。";
				}
			}
			if (txtFileName.Text.Trim().Length == 0)
			{
				return "出力ファイルを指定してください。";
			}
			return null;
		}

		/// <summary>
		/// 入力値を図郭レコード(A～E)と図郭原点に設定する
		/// </summary>
		void SetFrame()
		{
			dmFrameA.frmID = txtFrmID.Text;
			dmFrameA.frmName = txtFrmName.Text;
			dmFrameA.infoLevel = cmbInfoLevel.SelectedIndex;
			dmFrameA.titleName = txtTitleName.Text;
			// 修正履歴・撮影コースのレコードは出力しないので0
			dmFrameA.modifyNum = 0;
			// TryStrToInt is used for the optional code fields, where an empty box is allowed.
			dmFrameA.version = AcadUtil.TryStrToInt(txtVersion.Text);
			dmFrameA.remtype = 0;

			// X軸は北方向。左上=(右上X,左下Y)、右下=(左下X,右上Y)
			dmFrameB.LowerLeft_X = txtLLX.Text;
			dmFrameB.LowerLeft_Y = txtLLY.Text;
			dmFrameB.UperRight_X = txtURX.Text;
			dmFrameB.UperRight_Y = txtURY.Text;
			dmFrameB.UperLeft_X = txtURX.Text;
			dmFrameB.UperLeft_Y = txtLLY.Text;
			dmFrameB.LowerRight_X = txtLLX.Text;
			dmFrameB.LowerRight_Y = txtURY.Text;
			// The combo holds only "1" or "10", so the parse succeeds.
			dmFrameB.CorUnit = int.Parse(cmbCorUnit.Text);

			// The dates are zero-padded to 4 digits, for example "905" becomes "0905".
			dmFrameD.CreDate = txtCreDate.Text.PadLeft(4, '0');
			dmFrameD.SuvDate = txtSuvDate.Text.PadLeft(4, '0');
			dmFrameD.Course = txtCourse.Text.Length == 0 ? "0" : txtCourse.Text;
			dmFrameD.RecNum = 0;
			dmFrameD.InpEqu = txtInpEqu.Text;
			dmFrameD.SuvNum = txtSuvNum.Text;
			dmFrameD.SokCode = AcadUtil.TryStrToInt(txtSokCode.Text);
			dmFrameD.frmCode = AcadUtil.TryStrToInt(txtFrmCode.Text);
			dmFrameD.CnvCode = AcadUtil.TryStrToInt(txtCnvCode.Text);

			dmFrameE.WrkName = txtWrkName.Text;
			dmFrameE.LowerLeft_X = txtHasLLX.Text;
			dmFrameE.LowerLeft_Y = txtHasLLY.Text;
			dmFrameE.UperRight_X = txtHasURX.Text;
			dmFrameE.UperRight_Y = txtHasURY.Text;
			dmFrameE.UperLeft_X = txtHasURX.Text;
			dmFrameE.UperLeft_Y = txtHasLLY.Text;
			dmFrameE.LowerRight_X = txtHasLLX.Text;
			dmFrameE.LowerRight_Y = txtHasURY.Text;

			// 図郭原点 = 左下座標 + 端数(バージョン0は端数なし)。単位はレベル1000以下で1/1000、それ以外1/100
			double unt = int.Parse(DMOutConst.DMILevel[dmFrameA.infoLevel]) <= 1000 ? 1.0 / 1000 : 1.0 / 100;
			if (dmFrameA.version == 0)
			{
				unt = 0;
			}
			FrameOrg.Xcor = double.Parse(txtLLX.Text) + AcadUtil.TryStrToInt(txtHasLLX.Text) * unt;
			FrameOrg.Ycor = double.Parse(txtLLY.Text) + AcadUtil.TryStrToInt(txtHasLLY.Text) * unt;
		}

		/// <summary>
		/// 図面の要素をグループコード毎に集めてDMファイルに書き出す
		/// </summary>
		/// <param name="fileName">出力ファイル</param>
		/// <returns>出力した要素数</returns>
		static int WriteDM(string fileName)
		{
			// Records are collected per group first, because each group header holds counts that
			// are known only after all its entities have been read.
			var body = new List<string>();
			int totalElm = 0;
			var db = acApp.DocumentManager.MdiActiveDocument.Database;
			using (var tr = db.TransactionManager.StartTransaction())
			{
				foreach (int code in DMOutConst.GrpCodes)
				{
					// A null selection means no entity matched this group's wildcard, so the group
					// is skipped.
					var ss = AcadUtil.LayerSS(code.ToString() + "*");
					if (ss == null)
					{
						continue;
					}
					var GHR = new GroupHeader();
					AcadUtil.GHInit(ref GHR);
					GHR.Code = code.ToString().PadRight(4);
					var grpRecs = new List<string>();
					foreach (ObjectId id in ss.GetObjectIds())
					{
						var ent = (Entity)tr.GetObject(id, OpenMode.ForRead);
						// The wildcard also matches names longer or shorter than a code layer, so
						// only 7-digit names go on.
						if (!IsDMLayer(ent.Layer))
						{
							continue;
						}
						// This runs before ElementRecs, which copies DMOutConst's LayCode,
						// ObjCode, FigTyp and DivType into each element record.
						DMOutConst.brklayer(ent.Layer);
						string recType = ElementRecs(ent, tr, grpRecs);
						if (recType == null)
						{
							continue;
						}
						GHR.Exist = true;
						GHR.AllNum++;
						switch (recType)
						{
							case "E1": GHR.SrfNum++; break;
							case "E2": GHR.LinNum++; break;
							case "E3": GHR.CirNum++; break;
							case "E4": GHR.ArcNum++; break;
							case "E5": GHR.PntNum++; break;
							case "E6": GHR.DirNum++; break;
							case "E7": GHR.DscNum++; break;
						}
					}
					// A group whose entities were all unsupported writes no header and no records.
					if (!GHR.Exist)
					{
						continue;
					}
					totalElm += GHR.AllNum;
					body.Add(AcadUtil.GroupHRec(ref GHR));
					body.AddRange(grpRecs);
				}
				tr.Commit();
			}

			dmFrameB.totalElm = totalElm;
			// The record total counts the six frame records A–F written ahead of the body lines.
			dmFrameB.totalRec = body.Count + 6;
			using (var sw = new StreamWriter(fileName, false, Encoding.GetEncoding("Shift_JIS")))
			{
				sw.NewLine = "\r\n";
				sw.WriteLine(dmFrameA.dmFrameARec());
				sw.WriteLine(dmFrameB.dmFrameBRec());
				sw.WriteLine(dmFrameC.dmFrameCRec());
				sw.WriteLine(dmFrameD.dmFrameDRec());
				sw.WriteLine(dmFrameE.dmFrameERec());
				sw.WriteLine(dmFrameF.dmFrameFRec());
				foreach (string rec in body)
				{
					sw.WriteLine(rec);
				}
			}
			return totalElm;
		}

		/// <summary>
		/// DM読込のコード名レイヤ(所属2+オブジェクト2+図形分類2+区分1、例 7111020)か
		/// </summary>
		static bool IsDMLayer(string name)
		{
			if (name == null || name.Length != 7)
			{
				return false;
			}
			foreach (char c in name)
			{
				// Only ASCII digits pass, so a name with full-width digits is rejected.
				if (c < '0' || c > '9')
				{
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// 表から要素区分を引く(レイヤ名の先頭6桁、無ければ分類4桁+"00")
		/// </summary>
		static string RecTypeOf(Hashtable tbl, string layer, string def)
		{
			// Layer is at least 7 digits here. For layer "7111020", the table is tried under
			// "711102", then under "711100", then the default is used.
			string rt = tbl[layer.Substring(0, 6)] as string ?? tbl[layer.Substring(0, 4) + "00"] as string;
			return rt ?? def;
		}

		/// <summary>
		/// 要素1つの要素レコードと座標・文字レコードを作る
		/// </summary>
		/// <returns>要素区分(出力しない要素はnull)</returns>
		static string ElementRecs(Entity ent, Transaction tr, List<string> recs)
		{
			var ERec = new ElementRec();
			AcadUtil.ElRInit(ref ERec);
			ERec.LayCode = DMOutConst.LayCode;
			ERec.ObjCode = DMOutConst.ObjCode;
			ERec.FigTyp = DMOutConst.FigTyp;
			ERec.DivType = DMOutConst.DivType;
			var pts = new List<Point3d>();

			if (ent is Polyline pl)
			{
				ERec.RecType = RecTypeOf(DMOutConst.SrfLinTbl, ent.Layer, "E2");
				for (int i = 0; i < pl.NumberOfVertices; i++)
				{
					pts.Add(pl.GetPoint3dAt(i));
					// Each vertex is followed by points for its segment. The last vertex has a
					// segment only when the polyline is closed, and that segment wraps back to
					// vertex 0.
					if (i + 1 < pl.NumberOfVertices || pl.Closed)
					{
						// 弧の区間は弧を等分した点を加える(弦の誤差を座標値の単位の半分以内にし、丸めと合わせて単位以内)
						Point3d a = pl.GetPoint3dAt(i), b = pl.GetPoint3dAt((i + 1) % pl.NumberOfVertices);
						// c is half the chord, h is the gap between the segment's parameter
						// midpoint and the chord's midpoint, and u is half a coordinate unit. For
						// a straight segment, h is about 0, so no points are added.
						double c = a.DistanceTo(b) / 2, h = pl.GetPointAtParameter(i + 0.5).DistanceTo(a + (b - a) / 2), u = dmFrameB.CorUnit / 2000.0;
						if (h > u)
						{
							// This is the radius from half chord and sagitta. The central angle is
							// 2·2atan(h/c), and a piece whose chord error is u spans 2acos(1−u/r).
							// For example, c=10, h=1 and u=0.0005 give r=50.5 and n=45, so 44
							// inner points.
							double r = (c * c + h * h) / (2 * h);
							int n = (int)Math.Ceiling(2 * Math.Atan(h / c) / Math.Acos(1 - u / r));
							for (int k = 1; k < n; k++)
							{
								pts.Add(pl.GetPointAtParameter(i + (double)k / n));
							}
						}
					}
				}
				if (pl.Closed && pts.Count > 0)
				{
					// Repeating the first point closes the ring in the coordinate list.
					pts.Add(pts[0]);
				}
				ERec.AttNum = AcadUtil.GetAttElv(pl.Elevation);
				CrdRecs(recs, ERec, pts, false);
			}
			else if (ent is Polyline3d p3d)
			{
				ERec.RecType = RecTypeOf(DMOutConst.SrfLinTbl, ent.Layer, "E2");
				foreach (ObjectId vid in p3d)
				{
					pts.Add(((PolylineVertex3d)tr.GetObject(vid, OpenMode.ForRead)).Position);
				}
				if (p3d.Closed && pts.Count > 0)
				{
					pts.Add(pts[0]);
				}
				CrdRecs(recs, ERec, pts, true);
			}
			else if (ent is Line ln)
			{
				ERec.RecType = RecTypeOf(DMOutConst.SrfLinTbl, ent.Layer, "E2");
				pts.Add(ln.StartPoint);
				pts.Add(ln.EndPoint);
				// The line is written in 3D only when either end has a nonzero Z.
				CrdRecs(recs, ERec, pts, ln.StartPoint.Z != 0 || ln.EndPoint.Z != 0);
			}
			else if (ent is Circle cir)
			{
				// 円周上の3点
				ERec.RecType = "E3";
				for (int i = 0; i < 3; i++)
				{
					// The parameters 0, 2π/3 and 4π/3 give three points 120° apart.
					pts.Add(cir.GetPointAtParameter(i * 2 * Math.PI / 3));
				}
				CrdRecs(recs, ERec, pts, false);
			}
			else if (ent is Arc arc)
			{
				// 始点・中間点・終点。半周を超える弧は2つの3点組に分ける
				ERec.RecType = "E4";
				int n = arc.TotalAngle > Math.PI ? 2 : 1;
				for (int k = 0; k < n; k++)
				{
					for (int i = 0; i < 3; i++)
					{
						// This samples fractions (2k+i)/(2n) of the sweep. One triple is 0, 1/2,
						// 1. Two triples are 0, 1/4, 1/2 and 1/2, 3/4, 1, so the middle point
						// appears twice. A 270° arc from 0° gives 0, 67.5, 135, 135, 202.5 and
						// 270.
						pts.Add(arc.GetPointAtParameter(arc.StartAngle + arc.TotalAngle * (2 * k + i) / (2 * n)));
					}
				}
				CrdRecs(recs, ERec, pts, false);
			}
			else if (ent is BlockReference || ent is DBPoint)
			{
				Point3d pos = ent is BlockReference br ? br.Position : ((DBPoint)ent).Position;
				double rot = ent is BlockReference br2 ? br2.Rotation : 0;
				ERec.RecType = RecTypeOf(DMOutConst.PDTbl, ent.Layer, "E5");
				ERec.AttNum = AcadUtil.GetAttElv(pos.Z);
				if (ERec.RecType == "E5")
				{
					// 点は要素レコードの基準点に持つ
					ERec.RealTyp = 2;
					ERec.DatNum = 1;
					ERec.Xcor = AcadUtil.GetLocVal("X", pos.Y);
					ERec.Ycor = AcadUtil.GetLocVal("Y", pos.X);
					recs.Add(AcadUtil.ElmRec(ref ERec));
				}
				else
				{
					// 方向は配置点と回転方向の点
					pts.Add(pos);
					// The second point lies one drawing unit from the insertion point, in the
					// rotation direction.
					pts.Add(pos + new Vector3d(Math.Cos(rot), Math.Sin(rot), 0));
					CrdRecs(recs, ERec, pts, false);
				}
			}
			else if (ent is DBText txt)
			{
				var style = (TextStyleTableRecord)tr.GetObject(txt.TextStyleId, OpenMode.ForRead);
				var TxR = new TextRec();
				AcadUtil.TXRInit(ref TxR);
				TxR.TateYoko = style.IsVertical ? 1 : 0;
				// 縦書きは読込時に90度加えられる
				TxR.strAngle = AcadUtil.RTD(txt.Rotation - (style.IsVertical ? Math.PI / 2 : 0));
				// The height is stored in tenths, for example 2.5 becomes 25.
				TxR.strSize = (int)Math.Round(txt.Height * 10);
				List<string> chunks = SplitByte(txt.TextString ?? string.Empty, 64);
				ERec.RecType = "E7";
				// DatNum counts characters, while the chunks are split by bytes.
				ERec.DatNum = (txt.TextString ?? string.Empty).Length;
				ERec.RecNum = chunks.Count;
				ERec.Xcor = AcadUtil.GetLocVal("X", txt.Position.Y);
				ERec.Ycor = AcadUtil.GetLocVal("Y", txt.Position.X);
				recs.Add(AcadUtil.ElmRec(ref ERec));
				foreach (string s in chunks)
				{
					recs.Add(AcadUtil.TxtRec(ref TxR, s));
				}
			}
			else
			{
				return null;
			}
			return ERec.RecType;
		}

		/// <summary>
		/// 要素レコードと座標レコード(2次元は1行6点、3次元は1行4点)。X(北)に図面のY、Yに図面のX
		/// </summary>
		static void CrdRecs(List<string> recs, ElementRec ERec, List<Point3d> pts, bool is3D)
		{
			int per = is3D ? 4 : 6;
			ERec.RealTyp = is3D ? 3 : 2;
			ERec.DatNum = pts.Count;
			// This is the record count rounded up, for example 7 points in 2D give 2 records and
			// 13 points in 2D give 3.
			ERec.RecNum = (pts.Count + per - 1) / per;
			recs.Add(AcadUtil.ElmRec(ref ERec));
			for (int i = 0; i < pts.Count; i += per)
			{
				if (is3D)
				{
					var C3D = new Cord3DRec();
					AcadUtil.C3DRInit(ref C3D);
					// The last record is filled only up to the remaining points, and the rest keep
					// their initialised values.
					for (int j = 0; j < per && i + j < pts.Count; j++)
					{
						C3D.Cord[j].Xcor = AcadUtil.GetLocVal("X", pts[i + j].Y);
						C3D.Cord[j].Ycor = AcadUtil.GetLocVal("Y", pts[i + j].X);
						C3D.Cord[j].Elv = AcadUtil.GetLocVal("Z", pts[i + j].Z);
					}
					recs.Add(AcadUtil.Crd3DRec(ref C3D));
				}
				else
				{
					var C2D = new Cord2DRec();
					AcadUtil.C2DRInit(ref C2D);
					for (int j = 0; j < per && i + j < pts.Count; j++)
					{
						C2D.Crd2[j].Xcor = AcadUtil.GetLocVal("X", pts[i + j].Y);
						C2D.Crd2[j].Ycor = AcadUtil.GetLocVal("Y", pts[i + j].X);
					}
					recs.Add(AcadUtil.Crd2DRec(ref C2D));
				}
			}
		}

		/// <summary>
		/// 文字列をバイト数で分割する(2バイト文字は分けない)。空文字は1行
		/// </summary>
		static List<string> SplitByte(string str, int max)
		{
			var list = new List<string>();
			string cur = string.Empty;
			foreach (char c in str)
			{
				// A character that would push the current chunk past max starts the next chunk, so
				// a 2-byte character after 63 bytes goes to the next chunk and that chunk ends at
				// 63 bytes.
				if (CommonUtil.GetStrByte(cur + c) > max)
				{
					list.Add(cur);
					cur = string.Empty;
				}
				cur += c;
			}
			// The trailing chunk is always added, so an empty string yields one empty chunk.
			list.Add(cur);
			return list;
		}
	}
}
