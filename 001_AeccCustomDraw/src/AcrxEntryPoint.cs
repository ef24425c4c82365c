/*
 * Draws custom bands and banners on top of Civil 3D profile views by overruling their WorldDraw.
 * Start registers this object as a drawable overrule for ProfileView, and Stop removes it. The
 * static document and command handlers keep commandName current on the shared instance
 * MyPlugin.acrxEntryPoint, and WorldDraw reads that field to skip drawing during COMPARE and
 * COMPAREWORKER. On each draw the bottom band items are walked in order, each band's vertical
 * offset is built up from its style height, and then the per-band and per-view drawing methods are
 * called with the resulting origins. The constructor builds fixed tables that map band and view
 * style names to band types, titles and drawing delegates.
 */
namespace AeccCustomDraw
{
	using System;
	using Autodesk.Civil.DatabaseServices;
	using Autodesk.Civil.DatabaseServices.Styles;
	using Autodesk.AutoCAD.ApplicationServices;
	using Autodesk.AutoCAD.DatabaseServices;
	using Autodesk.AutoCAD.Runtime;
	using Autodesk.AutoCAD.Geometry;
	using Autodesk.AutoCAD.GraphicsInterface;
	using Autodesk.AutoCAD.GraphicsSystem;
	using Autodesk.AutoCAD.Colors;
	using Autodesk.AECC.Interop.UiLand;
	using Autodesk.AECC.Interop.Land;
	using Autodesk.AutoCAD.Interop;
	using System.Runtime.ExceptionServices;
	using System.Runtime.InteropServices;

	using acApp = Autodesk.AutoCAD.ApplicationServices.Core.Application;

	public partial class AcrxEntryPoint : DrawableOverrule
	{
		/// <summary>
		/// Set from the global command name when a command starts and reset to empty when it ends.
		/// The constructor also starts it as empty, so it is not null at any point shown. WorldDraw
		/// calls ToUpper on it, which would throw on null.
		/// </summary>
		private string commandName;
		/// <summary>
		/// Filled by Initialize from the host's ActiveX application object. It stays null until
		/// that lookup succeeds, which is what IsAcadInstanceNull reports.
		/// </summary>
		private Autodesk.AutoCAD.Interop.IAcadApplication acadApp;
		/// <summary>
		/// Obtained in Initialize through GetInterfaceObject on acadApp, so it is only assigned
		/// when acadApp is non-null.
		/// </summary>
		private Autodesk.AECC.Interop.UiLand.IAeccApplication aeccApp;

		private AeccBandStyleType bandstype;//	バンドスタイルの種類

		private double bandx;				//	帯の開始座標
		private double bandtxtheight;		//	帯の文字高さ
		/// <summary>
		/// Defaults to 1000 in the constructor and is overwritten from the working database's
		/// Dimscale each time a profile view is drawn.
		/// </summary>
		private double dimscale;			//	寸法尺度
		private string bandName;			//	帯毎の名称

		private string stapre;				//	前回の測点名
		private double majorval;				//	シリンダー状の大きい目盛りへの書き込み
		private double minorval;				//	シリンダー状の小さい目盛りへの書き込み
		private int staview;				//	測点の表示フラグ　0:非表示、1:表示

		private double offsetval;			//	オフセット値
		private string dbstrForm;			//	距離計の文字列書式
		private double bandtxtjiku;			//	帯の話の文字高さ
		private IAeccProfileView	pProfileView;	//	縦断図
		private AeccDisplayOrientation	viewMode;	//	図面の様式

		private Point3d pRightpos;
		private double dVectscale;

		private int iFlag;                  // 【ものさし】
		private int iAxiscolor;             // 【ものさし】
		private string strAxislayer;        // 【ものさし】


		private bool bExplodeCommandCheck; //【20110104】

		//注意)ここから追加
		// 帯
		private readonly AcrxEntryPoint.BANDDRAWINFO[]		BandDrawInfo;
		/// <summary>
		/// Must equal the number of rows in the constructor's band table, because an array
		/// initializer with an explicit size must list exactly that many elements. There are 31
		/// rows today: 2 for the single-distance bands, 3 vertical geometry, 3 horizontal geometry,
		/// 2 cumulative distance, 3 each for station, ground, plan, cut and fill, 1 each for the
		/// three HRDB-only bands, and 3 for widening.
		/// </summary>
		const int BANDDRAWINFO_COUNT = 31;

		// バナー
		private readonly AcrxEntryPoint.BANNERDRAWINFO[]	BannerDrawInfo;
		/// <summary>
		/// Follows the same size rule for the banner table, which has one row each for btJH, btMLIT
		/// and btHRDB.
		/// </summary>
		const int BANNERDRAWINFO_COUNT = 3;
		//注意)ここまで

		//	オーバーライトドロー
		[HandleProcessCorruptedStateExceptions]
		public override bool WorldDraw(Drawable drawable, WorldDraw wd)
		{

			//図面をオーバーライトドローで追加描画
			ProfileView pfv = drawable as ProfileView;

			//比較作業、比較確定時には縦断図から始まる表示物については単純に表示中の図面を描くことにする
			if (((MyPlugin.acrxEntryPoint.commandName).ToUpper().CompareTo("COMPARE") == 0)
				|| ((MyPlugin.acrxEntryPoint.commandName).ToUpper().CompareTo("COMPAREWORKER") == 0))
			{
				// Returns without any custom drawing and without calling base.WorldDraw while
				// either command runs. The command name is read from the shared instance, not from
				// this.
				return false;
			}
			//注意)道示化　ここから修正
			ViewTableRecord view = acApp.DocumentManager.MdiActiveDocument.Editor.GetCurrentView();
			// 平面図、水平方向か確認する
			if (view.ViewOrthographic != OrthographicView.TopView && (view.ViewDirection.X != 0 || view.ViewDirection.Y != 0 || view.ViewDirection.Z <= 0)) return base.WorldDraw(drawable, wd);
			//注意)道示化　ここまで
			if((pfv != null))
			{
				//AutoCADとCivil 3Dのアプリケーションを取得
				MyPlugin.acrxEntryPoint.Initialize();
				//注意)ここから修正
				Transaction asdf;
				// The transaction is handed to GetBandStyleHeight so it can open style objects. It
				// is disposed without a Commit before JPAeccProfileViewDraw runs.
				using (asdf = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction())
				{
					Database database = HostApplicationServices.WorkingDatabase;
					// Reads the drawing's current dimension scale on every draw, so a change to
					// Dimscale takes effect at the next redraw.
					dimscale = database.Dimscale; // 尺度
					// Running distance from the view's origin down to the bottom edge of the
					// current band.
					double up = 0.0d;
					ProfileViewBandSet bandset = pfv.Bands;
					ProfileViewBandItemCollection itemsNameOf;
					try { itemsNameOf = bandset.GetBottomBandItems(); }
					catch (System.Exception) { return base.WorldDraw(drawable, wd); } // 選択した描画バンドがバナー(<1>等)であれば 設定設定 呼び出し時エラーになり、その間は縦断線が描かれない事象に対する対策
					//【20130119】
					if (itemsNameOf.Count == 11) up = 20.0d; //二段書きのとき。
					// With exactly 11 bottom bands the offset starts at 20 instead of 0, which
					// shifts every band down by that amount. Each pass adds the band's style
					// height before computing its origin, so band i sits at the sum of the heights
					// of bands 0 to i. For example, with heights 10 and 15 and no preset, band 0
					// is placed 10 below the view origin and band 1 is placed 25 below; with 11
					// bands both would be 20 lower.
					for (int i = 0; i < itemsNameOf.Count; i++)
					{
						ProfileViewBandItem bandNameOf = itemsNameOf[i];
						up += GetBandStyleHeight(asdf, bandNameOf);
						// Only Y is shifted; X and Z stay at the view's own location.
						Point3d location = new Point3d(pfv.Location.X, pfv.Location.Y - up, pfv.Location.Z);
						// Called once per bottom band item, in collection order, with the band's
						// computed origin and its index.
						MyPlugin.acrxEntryPoint.JPAeccProfileViewBandDraw(pfv, location, i,  wd);
					}
				}
				// Runs once after all bands are done, using the view's own location rather than a
				// band offset.
				MyPlugin.acrxEntryPoint.JPAeccProfileViewDraw(pfv, pfv.Location, drawable, wd);
			}
			// Reached for drawables that are not profile views and after the custom drawing. It is
			// also reached early through the view test above unless the current view is the top
			// view or looks straight along positive Z.
			return base.WorldDraw(drawable, wd);
		}

		//	コマンドが起動する直前にコールされる。
		public static void CommandWillStart(System.Object sender, CommandEventArgs e)
		{
			// A static handler that writes into the shared instance, so commands started in any
			// document update the same field.
			MyPlugin.acrxEntryPoint.commandName = e.GlobalCommandName;
		}

		//	ドキュメント作成時
		public static void OnCreated(System.Object senderObj, DocumentCollectionEventArgs docColDocActEvtArgs)
		{
			Document doc = docColDocActEvtArgs.Document;
			//	コマンド開始時と終了時
			doc.CommandWillStart += new CommandEventHandler(CommandWillStart);
			// Paired with OnDestroyed, which removes the same two handlers. Delegate removal
			// matches by target and method, so a freshly created delegate there removes the one
			// added here.
			doc.CommandEnded += new CommandEventHandler(OnCommandEnded);
		}

		//	ドキュメント破棄時
		public static void OnDestroyed(System.Object senderObj, DocumentCollectionEventArgs docColDocActEvtArgs)
		{
			//CommandEndedの解除
			Document doc = docColDocActEvtArgs.Document;
			//	コマンド開始時と終了時
			doc.CommandWillStart -= new CommandEventHandler(CommandWillStart);
			doc.CommandEnded -= new CommandEventHandler(OnCommandEnded);
		}

		//コマンドの終了時にコールされるイベント
		public static void OnCommandEnded(System.Object sender, CommandEventArgs e)
		{
			// [EXPLODE]コマンド後に、容積計算図表の尺度を更新する。 //【20110104】
			ExplodeCommandCheck();

			// Resetting to empty rather than null keeps WorldDraw's ToUpper call valid between
			// commands.
			MyPlugin.acrxEntryPoint.commandName = string.Empty;
		}

		public AcrxEntryPoint()
		{
			commandName = string.Empty;

			//ここからBandDrawInfoのデータの書き込み部
			BANDDRAWINFO[]	BanDrawInfo = new BANDDRAWINFO[BANDDRAWINFO_COUNT] 
				{

				//基本-距離
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccProfileDataBandStyle, TitleText = "単 距 離", BandName = "JH_SD", BandName2009 = new []{ "JH_2009SD",	"NEXCO_2009SD" }, CustomDrawFunc = new CUSTOMDRAWFUNC(drawtankyori),  },
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccProfileDataBandStyle, TitleText = "単 距 離", BandName = "MLIT_SD", BandName2009 = new []{ "MLIT_2009SD",	""				}, CustomDrawFunc = new CUSTOMDRAWFUNC(drawtankyori),  }, //【20130119】[単距離]国土交通省追加対応。
				//
				//縦断線形図
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccVerticalGeometryBandStyle, TitleText = "縦断線形図", BandName = "JH_VG", BandName2009 = new []{ "JH_2009VG",  "NEXCO_2009VG"  }, CustomDrawFunc = new CUSTOMDRAWFUNC(drawjudansenkei1),},
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccVerticalGeometryBandStyle, TitleText = "縦断線形図", BandName = "MLIT_VG", BandName2009 = new []{ "MLIT_2009VG",  ""              }, CustomDrawFunc = new CUSTOMDRAWFUNC(drawjudansenkei),  },
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccVerticalGeometryBandStyle, TitleText = "縦断線形図", BandName = "HRDB_VG", BandName2009 = new []{ "HRDB_2009VG",  ""              }, CustomDrawFunc = new CUSTOMDRAWFUNC(drawjudansenkei2), },
				//		
				//平面線形曲率図																																										
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccHorizontalGeometryBandStyle, TitleText = "平面線形曲率図", BandName = "JH_HG", BandName2009 = new []{ "JH_2009HG",	"NEXCO_2009HG" }, CustomDrawFunc = new CUSTOMDRAWFUNC(DrawHeimen),},
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccHorizontalGeometryBandStyle, TitleText = "平面線形曲率図", BandName = "MLIT_HG", BandName2009 = new []{ "MLIT_2009HG",	""				}, CustomDrawFunc = new CUSTOMDRAWFUNC(DrawHeimen1), },
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccHorizontalGeometryBandStyle, TitleText = "平面線形曲率図", BandName = "HRDB_HG", BandName2009 = new []{ "HRDB_2009HG",	""				}, CustomDrawFunc = new CUSTOMDRAWFUNC(DrawHeimen2), },

				//
				//累加距離
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccProfileDataBandStyle, TitleText = "累加距離", BandName = "JH_DS", BandName2009 = new []{ "JH_2009DS",	"NEXCO_2009DS" }, CustomDrawFunc = new CUSTOMDRAWFUNC(drawruikakyori),  },
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccProfileDataBandStyle, TitleText = "累加距離", BandName = "MLIT_DS", BandName2009 = new []{ "MLIT_2009DS",	""				}, CustomDrawFunc = new CUSTOMDRAWFUNC(drawruikakyori),  }, //【20130119】[累加距離]国土交通省追加対応。
			
				//基本-測点
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccProfileDataBandStyle, TitleText = "測\u3000\u3000点", BandName = "JH_ST", BandName2009 = new []{ "JH_2009ST",	"NEXCO_2009ST" }, CustomDrawFunc = new CUSTOMDRAWFUNC(drawsokuten),    },
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccProfileDataBandStyle, TitleText = "測\u3000\u3000点", BandName = "MLIT_ST", BandName2009 = new []{ "MLIT_2009ST",	""				}, CustomDrawFunc = new CUSTOMDRAWFUNC(drawsokuten),    }, //【20130119】[測点]国土交通省追加対応。
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccProfileDataBandStyle, TitleText = "測\u3000\u3000点", BandName = "HRDB_ST", BandName2009 = new []{ "HRDB_2009ST",	""				}, CustomDrawFunc = new CUSTOMDRAWFUNC(drawsokuten),    },
				//
				//基本-地盤高
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccProfileDataBandStyle, TitleText = "地 盤 高", BandName = "JH_GH", BandName2009 = new []{ "JH_2009GH",	"NEXCO_2009GH" }, CustomDrawFunc = new CUSTOMDRAWFUNC(drawjibantaka),  },
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccProfileDataBandStyle, TitleText = "地 盤 高", BandName = "MLIT_GH", BandName2009 = new []{ "MLIT_2009GH",	""				}, CustomDrawFunc = new CUSTOMDRAWFUNC(drawjibantaka),  }, //【20130119】[地盤高]国土交通省追加対応。要領では「地盤高」だが、本体対応は「地 盤 高」なので合わせる。	
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccProfileDataBandStyle, TitleText = "地 盤 高", BandName = "HRDB_GH", BandName2009 = new []{ "HRDB_2009GH",	""				}, CustomDrawFunc = new CUSTOMDRAWFUNC(drawjibantaka),  },
				//		
				//基本-計画高
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccProfileDataBandStyle, TitleText = "計 画 高", BandName = "JH_PH", BandName2009 = new []{ "JH_2009PH",	"NEXCO_2009PH" }, CustomDrawFunc = new CUSTOMDRAWFUNC(drawkeikaku),  },
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccProfileDataBandStyle, TitleText = "計 画 高", BandName = "MLIT_PH", BandName2009 = new []{ "MLIT_2009PH",	""				}, CustomDrawFunc = new CUSTOMDRAWFUNC(drawkeikaku),  }, //【20130119】[計画高]国土交通省追加対応。
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccProfileDataBandStyle, TitleText = "施工基面高", BandName = "HRDB_PH", BandName2009 = new []{ "HRDB_2009PH",	""				}, CustomDrawFunc = new CUSTOMDRAWFUNC(drawkeikaku),  },
				//		
				//基本-切土
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccProfileDataBandStyle, TitleText = "切 土 高", BandName = "JH_CT", BandName2009 = new []{ "JH_2009CT",	"NEXCO_2009CT" }, CustomDrawFunc = new CUSTOMDRAWFUNC(drawkiridotaka),  },
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccProfileDataBandStyle, TitleText = "切 土 高", BandName = "MLIT_CT", BandName2009 = new []{ "MLIT_2009CT",	""				}, CustomDrawFunc = new CUSTOMDRAWFUNC(drawkiridotaka),  }, //【20130119】[切土高]国土交通省追加対応。
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccProfileDataBandStyle, TitleText = "切 土 高", BandName = "HRDB_CUT", BandName2009 = new []{ "HRDB_2009CUT",	""				}, CustomDrawFunc = new CUSTOMDRAWFUNC(drawkiridotaka),  },
				//		
				//基本-盛土
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccProfileDataBandStyle, TitleText = "盛 土 高", BandName = "JH_FL", BandName2009 = new []{ "JH_2009FL",	"NEXCO_2009FL" }, CustomDrawFunc = new CUSTOMDRAWFUNC(drawmoridotaka),  },
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccProfileDataBandStyle, TitleText = "盛 土 高", BandName = "MLIT_FL", BandName2009 = new []{ "MLIT_2009FL",	""				}, CustomDrawFunc = new CUSTOMDRAWFUNC(drawmoridotaka),  }, //【20130119】[盛土高]国土交通省追加対応。
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccProfileDataBandStyle, TitleText = "盛 土 高", BandName = "HRDB_FIL", BandName2009 = new []{ "HRDB_2009FIL",	""				}, CustomDrawFunc = new CUSTOMDRAWFUNC(drawmoridotaka),  },
				//		
				//基本-補正値
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccProfileDataBandStyle,	TitleText = "補 正 値",		BandName = "HRDB_AD", BandName2009 = new []{ "HRDB_2009AD",	""				}, CustomDrawFunc = new CUSTOMDRAWFUNC(drawhoseichi) },
				//				
				//基本-仮施工基面高
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccProfileDataBandStyle,	TitleText = "仮施工基面高",	BandName = "HRDB_SH", BandName2009 = new []{ "HRDB_2009SH",	""				}, CustomDrawFunc = new CUSTOMDRAWFUNC(drawkarikimentaka) },
				//
				//基本-補正区分
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccVerticalGeometryBandStyle,	TitleText = "補正区分" ,	BandName = "HRDB_VC", BandName2009 = new []{ "HRDB_2009VC",	""				}, CustomDrawFunc = new CUSTOMDRAWFUNC(drawhoseikubun) },
				//		
				//基本-拡幅
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccSuperElevationBandStyle, TitleText = "拡幅", BandName = "JH_MI", BandName2009 = new []{ "JH_2009MI",	"NEXCO_2009MI" }, CustomDrawFunc = new CUSTOMDRAWFUNC(drawkatakoukaku),  },
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccSuperElevationBandStyle, TitleText = "拡幅", BandName = "MLIT_MI", BandName2009 = new []{ "MLIT_2009MI",	""				}, CustomDrawFunc = new CUSTOMDRAWFUNC(drawkatakoukaku),  }, //【20130119】[拡幅]国土交通省追加対応。
				new BANDDRAWINFO { bandstype = AeccBandStyleType.aeccSuperElevationBandStyle, TitleText = "拡幅", BandName = "HRDB_MI", BandName2009 = new []{ "HRDB_2009MI",	""				}, CustomDrawFunc = new CUSTOMDRAWFUNC(drawkatakoukaku),  },



		};
			// Each row ties a band style type and a title to a band style name, two alternative
			// names (the second is empty where there is none) and the delegate that draws the
			// band. Rows with the same title share a drawing method, except the vertical and
			// horizontal geometry rows, which each use a different method.
			this.BandDrawInfo = BanDrawInfo;

			//注意)ここから追加
			// バナー
			BANNERDRAWINFO[]	BannerDrawInfo = new BANNERDRAWINFO[BANNERDRAWINFO_COUNT] {
				new BANNERDRAWINFO { BannerType = BANNERTYPE.btJH,	 ViewName = "JH_PFVSTYLE",		ViewName2009 = new []{ "JH_2009縦断図スタイル",	"NEXCO_2009縦断図スタイル" } },
				new BANNERDRAWINFO { BannerType = BANNERTYPE.btMLIT, ViewName = "MLIT_PFVSTYLE",	ViewName2009 = new []{ "MLIT_2009縦断図スタイル",	"MLIT_縦断図スタイル" } }, //【20130119】[縦断図スタイル]国土交通省追加対応。
				new BANNERDRAWINFO { BannerType = BANNERTYPE.btHRDB, ViewName = "HRDB_PFVSTYLE",	ViewName2009 = new []{ "HRDB_2009縦断図スタイル",	"" } },

			};
			// Each banner row maps a BANNERTYPE to a profile view style name and two alternative
			// names; the HRDB row's second alternative is empty.
			this.BannerDrawInfo = BannerDrawInfo;
			//注意)ここまで

			bandx = 40.0;
			// Derived from bandx: 0.05 × 40 = 2.0.
			bandtxtheight = 0.05 * bandx;
			dimscale = 1000.0;

			bandName = string.Empty;
			stapre = string.Empty;
			majorval = 100.0;
			minorval = 20.0;
			staview = 0;
			offsetval = 20.0;

			// Composite format for distance text; 12.3456 formatted with it becomes "12.346".
			dbstrForm = "{0:0.000}";
			bandtxtjiku = 1.0;

			dVectscale = 0.0;

			iFlag = 0;             // 【ものさし】
			iAxiscolor = 0;        // 【ものさし】
			strAxislayer = string.Empty;   // 【ものさし】
		}
		//設定されているタイミングが一定ではないので、明示的に関数で呼び出し対応する
		public void Initialize()
		{
			//作っているアプリでインポートしている場合アプリは２つ表示されるが、常に使うべきは下記の方法

			// Connect to AutoCAD
			string progID_AutoCADApp = "AutoCAD.Application";
			// ProgID of the Civil 3D UI application object requested from acadApp below.
			string progID_AeccUiApp = "AeccXUiLand.AeccApplication.13.5";

			// The host's own ActiveX application object is read. Any exception is swallowed, so
			// acadApp keeps whatever value it had before.
			try
			{
				acadApp = (Autodesk.AutoCAD.Interop.IAcadApplication)
							Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication;
			}
			catch (System.Exception)
			{
			}

			//AutoCADを掴む
			if (acadApp != null)
			{
				// The host application is made visible before the Civil object is requested. An
				// exception from GetInterfaceObject is not caught here, unlike the acadApp lookup
				// above.
				acadApp.Visible = true;
				//AutoCAD.Interop(IAcadApplication)の参照だとIntキャストで防げるかと思ったが防げなかったので
				//型が曖昧な変数はダイナミック型に避けることに、AutoCADは単純にダイナミック型で型を指定しない方法に
				aeccApp = (Autodesk.AECC.Interop.UiLand.IAeccApplication)acadApp.GetInterfaceObject(progID_AeccUiApp);
			}
		}

		/// <summary>
		/// Registers this overrule for the ProfileView class and turns overruling on. WorldDraw is
		/// not called for profile views until this has run, and Stop reverses it.
		/// </summary>
		public void Start()
		{
			//オーバーライト表示を開始
			Overrule.AddOverrule(RXObject.GetClass(typeof(Autodesk.Civil.DatabaseServices.ProfileView)), this, true);
			//オーバーライト表示をオンにする
			Overrule.Overruling = true;
		}

		/// <summary>
		/// Overrule.Overruling is a process-wide switch, so setting it to false turns off every
		/// registered overrule, not just this one.
		/// </summary>
		public void Stop()
		{
			//	オーバーライト表示を削除
			Overrule.RemoveOverrule(RXObject.GetClass(typeof(Autodesk.Civil.DatabaseServices.ProfileView)), this);
			//	オーバーライト表示をオフにする
			Overrule.Overruling = false;
		}

		//デバッグ時に確認しやすい場所に置いておく
		public bool IsAcadInstanceNull()
		{
			// Reports true until Initialize has obtained the host application object.
			if (this.acadApp!=null)
			{
				return false;
			}
			return true;
		}
		//注意)道示化　ここから修正
		private static int StaCmp(STAPRO sta1, STAPRO sta2)
		{
			// Orders stations by oldval and treats values closer than 0.0001 as equal. For
			// example, 100.00005 against 100.0 gives 0, 100.5 against 100.0 gives 1, and 99.9
			// against 100.0 gives -1. Its signature matches Comparison<STAPRO>, so it can be used
			// to sort stations.
			STAPRO p1 = sta1;
			STAPRO p2 = sta2;
			double diff = p1.oldval - p2.oldval;
			if (Math.Abs(diff) < 0.0001)
			{
				return 0;
			}
			else if (diff >= 0)
			{
				// Reached only when diff is at least 0.0001, so a diff of exactly 0 never gets
				// here.
				return 1;
			}
			return -1;
		}
		//注意)道示化　ここまで
	}
}
