/*
 * Checks the main-point table Primary builds from an alignment by calling its two private static
 * steps through reflection. MainPoints sorts the entities by start station, passes them to
 * SubdivideEntities, hands the parts with the station increment and equations to
 * EnumerateMainPoints, and F reads each row's public fields by name. Alignments either come from
 * alignment.json opened in a host or are built entity by entity in a new document. One test
 * instead runs the PRIMARY command in the host and checks which dialogs it reaches.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using AcadHost;
using AlignmentCalc._Commands;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;

namespace AlignmentCalc.Tests
{
    public class PrimaryTests
    {
        /// <summary>Primary's own steps as Execute runs them: entities by start station, split, then numbered rows.</summary>
        static List<object> MainPoints(Alignment al)
        {
            var flags = BindingFlags.NonPublic | BindingFlags.Static;
            // Sorting happens here, so SubdivideEntities receives the entities in station order
            // whatever order al.Entities holds them in.
            var parts = typeof(Primary).GetMethod("SubdivideEntities", flags)
                .Invoke(null, new object[] { from item in al.Entities.Cast<AlignmentCurve>() orderby item.StartStation select item });
            var rows = typeof(Primary).GetMethod("EnumerateMainPoints", flags).Invoke(null, new[] { parts, al.StationIndexIncrement, al.StationEquations });
            return ((IEnumerable)rows).Cast<object>().ToList();
        }

        /// <summary>
        /// Reads a public field by name, so a renamed row field fails at run time rather than at
        /// compile time.
        /// </summary>
        static object F(object row, string name) => row.GetType().GetField(name).GetValue(row);

        static Alignment Open(string path)
        {
            var doc = new Host(new PeekableReader(new string[0]), new StringWriter()).Open(path);
            // Only the first alignment id is taken.
            var id = CivilDocument.GetCivilDocument(doc.Database).GetAlignmentIds()[0];
            return (Alignment)id.GetObject(OpenMode.ForRead);
        }

        [Fact]
        public void ExampleAlignmentGivesItsMainPoints()
        {
            var rows = MainPoints(Open(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "alignment.json")));
            // name, station text, north, east, direction (deg), radius in, radius out
            var expected = new (string, string, double, double, double?, double?, double?)[]
            {
                ("BP", "0+00.000000", 5000, 10000, 28.6479, null, null),
                ("KA1-1", "0+150.000000", 5071.91383, 10131.63738, 28.6479, double.PositiveInfinity, 200),
                ("KE1-1", "0+200.000000", 5094.02142, 10176.44569, 21.48593, 200, 200),
                ("KE1-2", "0+280.000000", 5107.85740, 10254.69967, 358.56773, 200, double.PositiveInfinity),
                ("KA1-2", "0+350.000000", 5102.45480, 10304.37202, 351.40576, null, null),
                ("EP", "0+470.000000", 5084.52223, 10423.02455, null, null, null),
            };
            Assert.Equal(expected.Length, rows.Count);
            for (int i = 0; i < rows.Count; i++)
            {
                var (name, sta, x, y, dir, rIn, rOut) = expected[i];
                Assert.Equal(name, F(rows[i], "name"));
                Assert.Equal(sta, F(rows[i], "station"));
                // pointX holds the north value and pointY the east one, compared to three
                // decimals.
                Assert.Equal(x, (double)F(rows[i], "pointX"), 3);
                Assert.Equal(y, (double)F(rows[i], "pointY"), 3);
                Assert.Equal(dir.HasValue, F(rows[i], "direction") != null);
                // Worked: 28.6479° is 0.5 rad; the 50 m spiral into R=200 turns L/(2R)=0.125 rad,
                // 7.162°, giving 21.48593, and the 80 m arc turns 0.4 rad, 22.918°, further,
                // wrapping below zero to 358.56773.
                if (dir.HasValue) Assert.Equal(dir.Value, (double)F(rows[i], "direction"), 3);
                // Radii compare exactly, infinity included; the tangent side of a spiral is
                // PositiveInfinity and rows outside any curve carry null.
                Assert.Equal(rIn, (double?)F(rows[i], "radiusIn"));
                Assert.Equal(rOut, (double?)F(rows[i], "radiusOut"));
            }
            // A of the first spiral: KA1-1 at 150 to KE1-1 at 200 is L=50 into R=200, and
            // √(200·50)=100.
            Assert.Equal(100, (double)F(rows[1], "aValue"), 6);
        }

        [Fact]
        public void PrimaryInTheHostReachesTheSaveDialogOrTheListWindow()
        {
            var output = new StringWriter();
            // Each PRIMARY run takes the next queued input line in order.
            var host = new Host(new PeekableReader(new[] { "A0", "" }), output);
            host.Open(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "alignment.json"));
            host.Load(typeof(Primary).Assembly);
            host.RunLine("PRIMARY");  // picked by handle: main points computed, then the save dialog (cancelled)
            host.RunLine("PRIMARY");  // Enter: the list window of the drawing's alignments (cancelled)
            Assert.Null(host.LastError);
            // Carriage returns are stripped so the expected multi-line window text can use \n
            // alone.
            var text = output.ToString().Replace("\r", "");
            Assert.Contains("[WPF SaveFileDialog] 線形主要点 を出力する Excel シートを選択", text);
            Assert.Contains("[WPF window] 線形を選択 (AlignmentWindow)\n  ComboBox ComboBox_IdName:\n    > 中心線 No.1", text);
        }

        [Fact]
        public void GroupWithoutItsLastPartTurningLeftAndABackwardEquation()
        {
            var db = new Host(new PeekableReader(new string[0]), new StringWriter()).NewDocument().Database;
            var al = (Alignment)Alignment.Create(CivilDocument.GetCivilDocument(db), "SC", ObjectId.Null, "0", "", "").GetObject(OpenMode.ForWrite);
            // With 1000 per index and no raw station reaching 1000, every station text starts with
            // 0+.
            al.StationIndexIncrement = 1000;
            al.Entities.Add(new AlignmentEntityDefinition { Type = AlignmentEntityType.Line, Start = new[] { 0.0, 0.0 }, Direction = 0, Length = 100 });
            // The group holds a spiral into R=150 and the arc but no closing spiral, and both turn
            // left.
            al.Entities.Add(new AlignmentEntityDefinition
            {
                Type = AlignmentEntityType.SpiralCurve,
                Parts = new List<AlignmentEntityDefinition>
                {
                    new AlignmentEntityDefinition { Type = AlignmentEntityType.Spiral, RadiusOut = 150, Length = 40, Turn = "Left" },
                    new AlignmentEntityDefinition { Type = AlignmentEntityType.Arc, Radius = 150, Length = 50, Turn = "Left" },
                },
            });
            al.Entities.Add(new AlignmentEntityDefinition { Type = AlignmentEntityType.Line, Length = 60 });
            al.StationEquations.Add(130, 100, Autodesk.Civil.StationEquationType.Increasing);

            // Worked: KE1-1 sits at raw 140, 100 plus the 40 m spiral, and shows 110; EC1 at raw
            // 190 shows 160; EP at raw 250 shows 220.
            var rows = MainPoints(al);
            Assert.Equal(new[] { "BP", "KA1-1", "KE1-1", "EC1", "EP" }, rows.Select(r => F(r, "name")));
            // From raw 130 on the stations run 30 back; those below the equation's back station get "#".
            Assert.Equal(new[] { "0+00.000000", "0+100.000000", "#0+110.000000", "0+160.000000", "0+220.000000" }, rows.Select(r => F(r, "station")));
            // A left turn makes radii and A negative: in from -∞ to -150, A = -√(150·40) ≈ -77.46;
            // rounding to 9 decimals keeps floating error in the root from failing the comparison.
            Assert.Equal(new double?[] { double.NegativeInfinity, -150, Math.Round(-Math.Sqrt(150 * 40), 9) }, new[] { "radiusIn", "radiusOut", "aValue" }.Select(f => (double?)F(rows[1], f)).Select(v => v.HasValue ? Math.Round(v.Value, 9) : v));
            // The arc row starts at the spiral's end radius, still negative.
            Assert.Equal(-150, (double?)F(rows[2], "radiusIn"));
        }

        [Fact]
        public void UnsupportedEntityStopsWithTheMessage()
        {
            var db = new Host(new PeekableReader(new string[0]), new StringWriter()).NewDocument().Database;
            var al = (Alignment)Alignment.Create(CivilDocument.GetCivilDocument(db), "CRC", ObjectId.Null, "0", "", "").GetObject(OpenMode.ForWrite);
            al.Entities.Add(new AlignmentEntityDefinition { Type = AlignmentEntityType.Line, Start = new[] { 0.0, 0.0 }, Length = 50 });
            // A curve followed by a reversing curve is a group type absent from the list the
            // message names.
            al.Entities.Add(new AlignmentEntityDefinition
            {
                Type = AlignmentEntityType.CurveReverseCurve,
                Parts = new List<AlignmentEntityDefinition>
                {
                    new AlignmentEntityDefinition { Type = AlignmentEntityType.Arc, Radius = 100, Length = 30, Turn = "Left" },
                    new AlignmentEntityDefinition { Type = AlignmentEntityType.Arc, Radius = 100, Length = 30, Turn = "Right" },
                },
            });
            // Reflection wraps the thrown exception, so its type and message are read from
            // InnerException.
            var ex = Assert.Throws<TargetInvocationException>(() => MainPoints(al));
            Assert.IsType<NotImplementedException>(ex.InnerException);
            Assert.Equal("Line, Arc, Spiral, SCS, SC, CS, SSCSS, SSC, CSS, STS, ST, TS, SS 以外を含む線形には対応していません。", ex.InnerException.Message);
        }
    }
}
