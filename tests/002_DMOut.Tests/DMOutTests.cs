/*
 * Drives the DM export form against an in-memory drawing and checks the fixed-width Shift_JIS file
 * it writes. NewDrawing builds a host document holding the frame properties as summary info, one
 * layer per entity layer and the given entities. OpenForm runs the form's load handler by
 * reflection and points it at a file path, and ClickOK runs its OK handler, which writes the file.
 * The tests split the result into CRLF records of 84 bytes and read fields by 1-based byte column
 * through Cut, turning coordinates back into drawing units to compare them with the entities.
 * Further tests cover the byte-width checks while typing and on OK, and the dmtest command.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using AcadHost;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using DMOut;

namespace DMOut.Tests
{
    public class DMOutTests
    {
        /// <summary>
        /// Records are measured and cut in Shift_JIS bytes, where each kanji takes two, so a
        /// field's width differs from its character count once double-byte text is in it.
        /// </summary>
        static readonly Encoding Sjis = Encoding.GetEncoding("Shift_JIS");
        /// <summary>
        /// Lets the tests reach the form's private handlers and fields, which they call directly
        /// instead of showing the form.
        /// </summary>
        const BindingFlags Any = BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public;

        /// <summary>A drawing with the frame properties 009 writes and a line, a circle and a text on DM layers.</summary>
        static StringWriter NewDrawing() => NewDrawing(
            new Line(new Point3d(-15950, -45250, 0), new Point3d(-15700, -45250, 0)) { Layer = "2101020" },
            new Circle(new Point3d(-15850, -45150, 0), Vector3d.ZAxis, 0.75) { Layer = "4211030" },
            new DBText { Position = new Point3d(-15860, -45240, 0), Height = 3.0, TextString = "例示町一丁目", Layer = "8101020" },
            new Line(new Point3d(0, 0, 0), new Point3d(1, 1, 0)) { Layer = "0" });

        /// <summary>
        /// Returns the writer the host prints to, which the first test searches for the export's
        /// element count.
        /// </summary>
        static StringWriter NewDrawing(params Entity[] ents)
        {
            var output = new StringWriter();
            var db = new Host(new PeekableReader(new string[0]), output).NewDocument().Database;
            string[] keys = { "図郭識別番号", "図郭名称", "地図情報レベル", "タイトル名", "修正回数", "バージョン", "左下座標", "右上座標", "座標値の単位",
                "作成年月", "現地調査年月", "撮影コース数", "撮影コースレコード数", "入力機器名", "公共測量承認番号", "測地成果識別コード", "図郭識別コード",
                "変換手法識別コード", "作業機関名", "端数左下", "端数右上" };
            string[] vals = { "09KE3521", "例示町", "500", "題名", "0", "1", " -45300 -16000", " -45000 -15600", "1",
                "2612", "2611", "0", "0", "TS", "R8-1", "2", "9", "0", "例示測量", "05000250", "00000000" };
            // keys and vals pair by index, so both arrays must keep the same length and order; the
            // first test sees 図郭名称 come back in txtFrmName.
            for (int i = 0; i < keys.Length; i++) db.SummaryInfo.Custom.Add(new KeyValuePair<string, string>(keys[i], vals[i]));
            using (var tr = db.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite);
                var lt = (LayerTable)tr.GetObject(db.LayerTableId, OpenMode.ForWrite);
                // Distinct keeps a layer shared by two entities from being added twice, and layer
                // 0 is skipped because every new database already has it.
                foreach (var name in ents.Select(e => e.Layer).Distinct().Where(n => n != "0"))
                {
                    var l = new LayerTableRecord { Name = name }; lt.Add(l); tr.AddNewlyCreatedDBObject(l, true);
                }
                foreach (var e in ents) { ms.AppendEntity(e); tr.AddNewlyCreatedDBObject(e, true); }
                tr.Commit();
            }
            return output;
        }

        static FrmPara OpenForm(string file)
        {
            var form = new FrmPara();
            // The form is never shown, so nothing else would run its load handler; the first test
            // relies on it having filled txtFrmName from the summary info.
            typeof(FrmPara).GetMethod("FrmPara_Load", Any).Invoke(form, new object[] { form, EventArgs.Empty });
            Box(form, "txtFileName").Text = file;
            return form;
        }
        static TextBox Box(Form f, string name) => (TextBox)typeof(FrmPara).GetField(name, Any).GetValue(f);
        static void ClickOK(Form f) => typeof(FrmPara).GetMethod("btnOK_Click", Any).Invoke(f, new object[] { f, EventArgs.Empty });
        /// <summary>
        /// col is 1-based and len counts bytes: "M " and the 8-character id fill 10 bytes and the
        /// three kanji of 例示町 the next 6, so column 1 with length 16 covers both.
        /// </summary>
        static string Cut(byte[] rec, int col, int len) => Sjis.GetString(rec, col - 1, len);

        [Fact]
        public void OkWritesFrameHeaderAndOneRecordPerEntity()
        {
            var output = NewDrawing();
            // GetTempFileName creates an empty file, so it is deleted to leave a path that does
            // not exist; File.Exists can then show whether the export wrote anything.
            string file = Path.GetTempFileName();
            File.Delete(file);
            var form = OpenForm(file);
            Assert.Equal("例示町", Box(form, "txtFrmName").Text);
            ClickOK(form);
            Assert.Equal(DialogResult.OK, form.DialogResult);
            // Three elements although four entities were added: the line on layer 0 gets no
            // record.
            Assert.Contains("(3要素)", output.ToString());

            var text = File.ReadAllText(file, Sjis);
            Assert.EndsWith("\r\n", text);
            // Every record, the last included, ends in CRLF, so the final pair is dropped before
            // splitting to avoid an empty trailing record.
            var recs = text.Substring(0, text.Length - 2).Split(new[] { "\r\n" }, StringSplitOptions.None).Select(Sjis.GetBytes).ToList();
            Assert.All(recs, r => Assert.Equal(84, r.Length));
            Assert.Equal("M 09KE3521例示町", Cut(recs[0], 1, 16));
            Assert.Equal("  500", Cut(recs[0], 31, 5));
            Assert.Equal(" -45300 -16000 -45000 -15600", Cut(recs[1], 1, 28));
            Assert.Equal("     3", Cut(recs[1], 32, 6));
            Assert.Equal("  1", Cut(recs[1], 45, 3));
            Assert.Equal("05000250", Cut(recs[4], 41, 8));

            // Group 21: the line (E2, no table entry), X north / Y east in mm from the frame origin (-45299.5, -15999.75).
            Assert.Equal("H 21  ", Cut(recs[6], 1, 6));
            Assert.Equal("    1    0    0    1", Cut(recs[6], 19, 20));
            Assert.Equal("E22101", Cut(recs[7], 1, 6));
            Assert.Equal(" 22", Cut(recs[7], 19, 3));
            Assert.Equal("   2   1", Cut(recs[7], 28, 8));
            // Worked: the start (-15950, -45250) lies 49.5 north and 49.75 east of the origin,
            // written as 49500 and 49750; the end at east -15700 gives 299750.
            Assert.Equal("  49500  49750  49500 299750", Cut(recs[8], 1, 28));
            // Group 42: the circle as three points on it.
            Assert.Equal("H 42  ", Cut(recs[9], 1, 6));
            Assert.Equal("E34211", Cut(recs[10], 1, 6));
            // Each point takes 14 bytes, north in the first 7 and east in the next 7; dividing by
            // 1000 and adding back the origin gives drawing X from the east value and Y from the
            // north one.
            var c = Enumerable.Range(0, 3).Select(i => new Point2d(int.Parse(Cut(recs[11], 8 + 14 * i, 7)) / 1000.0 - 15999.75, int.Parse(Cut(recs[11], 1 + 14 * i, 7)) / 1000.0 - 45299.5));
            Assert.All(c, p => Assert.Equal(0.75, p.GetDistanceTo(new Point2d(-15850, -45150)), 2));
            // Group 81: the text, its insert point, size 3.0 as 30 and the string from column 21.
            Assert.Equal("E78101", Cut(recs[13], 1, 6));
            // Worked: the insert point (-15860, -45240) is 59.5 north and 139.75 east of the
            // origin, hence 59500 and 139750.
            Assert.Equal("   6   1  59500 139750", Cut(recs[13], 28, 22));
            Assert.Equal("0      0   30", Cut(recs[14], 1, 13));
            Assert.Equal("例示町一丁目", Cut(recs[14], 21, 12));
            // Six header records, then three records for each of the three groups.
            Assert.Equal(15, recs.Count);
        }

        /// <summary>
        /// Runs the whole save path for the drawing NewDrawing set up just before and returns the
        /// records as byte arrays, with the same CRLF handling as the first test.
        /// </summary>
        static List<byte[]> Export(string file)
        {
            File.Delete(file);
            ClickOK(OpenForm(file));
            var text = File.ReadAllText(file, Sjis);
            return text.Substring(0, text.Length - 2).Split(new[] { "\r\n" }, StringSplitOptions.None).Select(Sjis.GetBytes).ToList();
        }

        [Fact]
        public void RecordTypesFollowTheTablesAndLongArcsSplit()
        {
            NewDrawing(
                new Polyline { Layer = "3001020", Closed = true },  // 300100 in SrfLinTbl: face E1
                new BlockReference(new Point3d(-15890, -45192.75, 0), ObjectId.Null) { Layer = "3503000" },  // 350300 in PDTbl: point E5
                new Arc(new Point3d(-15700, -45230, 0), 20, 0, 1.5 * Math.PI) { Layer = "2101020" });  // 270 degrees
            var recs = Export(Path.GetTempFileName());
            var elems = recs.Where(r => r[0] == (byte)'E').Select(r => Cut(r, 1, 2) + Cut(r, 28, 8)).ToList();
            // Record type plus the two counts at columns 28–35; the arc's E4 with 6 points comes
            // first although it was added last.
            Assert.Equal(new[] { "E4   6   1", "E1   0   0", "E5   1   0" }, elems);
            var sym = recs.Single(r => Cut(r, 1, 2) == "E5");
            // Worked: the block's insert point (-15890, -45192.75) is 106.75 north and 109.75 east
            // of the origin, hence 106750 and 109750.
            Assert.Equal(" 106750 109750", Cut(sym, 36, 14));
            // 009 rebuilds an arc from each point triple and keeps the part of at most 180 degrees: two halves.
            var arc = recs[recs.FindIndex(r => Cut(r, 1, 2) == "E4") + 1];
            var pts = Enumerable.Range(0, 6).Select(i => new Point2d(int.Parse(Cut(arc, 8 + 14 * i, 7)) / 1000.0 - 15999.75, int.Parse(Cut(arc, 1 + 14 * i, 7)) / 1000.0 - 45299.5)).ToList();
            // The first half ends and the second half starts on the same point, the one at 135
            // degrees, half of the 270-degree sweep.
            Assert.Equal(pts[2], pts[3]);
            Assert.Equal(-45230 + 20 * Math.Sin(0.75 * Math.PI), pts[2].Y, 2);
        }

        [Fact]
        public void PolylineArcSegmentIsWrittenAsPointsAlongTheArc()
        {
            var pl = new Polyline { Layer = "2101020" };  // a half circle of radius 10 from (-15800,-45200) bulging south
            // Bulge 1 makes the segment from this vertex a half circle about the chord's middle
            // (-15790, -45200) with radius 10; a positive bulge runs counterclockwise, which from
            // west to east passes south.
            pl.AddVertexAt(0, new Point2d(-15800, -45200), 1, 0, 0);
            pl.AddVertexAt(1, new Point2d(-15780, -45200), 0, 0, 0);
            NewDrawing(pl);
            var recs = Export(Path.GetTempFileName());
            int e = recs.FindIndex(r => Cut(r, 1, 2) == "E2");
            // The point count sits in columns 28–31 of the element record, and the points follow
            // six per data record, so point i is in record e+1+i/6 at slot i%6.
            int n = int.Parse(Cut(recs[e], 28, 4));
            var pts = Enumerable.Range(0, n).Select(i => recs[e + 1 + i / 6]).Select((r, i) => new Point2d(int.Parse(Cut(r, 8 + 14 * (i % 6), 7)) / 1000.0 - 15999.75, int.Parse(Cut(r, 1 + 14 * (i % 6), 7)) / 1000.0 - 45299.5)).ToList();
            // The last written point is exactly the segment's end vertex.
            Assert.Equal(new Point2d(-15780, -45200), pts[n - 1]);
            // 009 joins the points with straight lines: each chord's middle stays within the unit (1 mm) of the circle.
            Assert.All(pts.Skip(1).Select((p, i) => new Point2d((p.X + pts[i].X) / 2, (p.Y + pts[i].Y) / 2)), m => Assert.Equal(10, m.GetDistanceTo(new Point2d(-15790, -45200)), 0.001));
            Assert.True(pts.All(p => p.Y <= -45200));
        }

        [Fact]
        public void FieldOverItsByteWidthIsRefused()
        {
            NewDrawing();
            string file = Path.GetTempFileName();
            File.Delete(file);
            var form = OpenForm(file);
            var name = Box(form, "txtFrmName");
            name.Text = "一二三四五六七八九十一";  // 22 bytes in a 20-byte field
            ClickOK(form);
            // A refused field writes nothing: the path deleted above still does not exist.
            Assert.False(File.Exists(file));
            Assert.Equal("図郭名称は20バイト以内で入力してください。", ((Label)typeof(FrmPara).GetField("lblMsg", Any).GetValue(form)).Text);

            // Typing: a double-byte character that would pass the width is dropped, a control character is not.
            name.Text = "一二三四五六七八九十";
            // OnChar is not a TextBox member, so it is looked up on the box's runtime type.
            var onChar = name.GetType().GetMethod("OnChar", Any);
            // Ten kanji already fill the 20 bytes, so one more would make 22.
            var key = new KeyPressEventArgs('一');
            onChar.Invoke(name, new object[] { key });
            Assert.True(key.Handled);
            key = new KeyPressEventArgs('\b');
            onChar.Invoke(name, new object[] { key });
            // Backspace passes through, so a full field can still be edited.
            Assert.False(key.Handled);
        }

        [Fact]
        public void DmtestPrintsItsLine()
        {
            var output = new StringWriter();
            var host = new Host(new PeekableReader(new string[0]), output);
            host.NewDocument();
            host.Load(typeof(FrmPara).Assembly);
            // The command is only known to the host after the form's assembly has been loaded.
            host.RunLine("dmtest");
            Assert.Contains("** DMTEST **", output.ToString());
        }
    }
}
