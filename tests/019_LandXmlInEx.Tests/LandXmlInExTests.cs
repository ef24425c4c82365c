/*
 * Drives the LandXML import plug-in end to end inside an in-process host. Each test edits a copy
 * of the bundled sample.xml with LINQ to XML and saves it to a fresh temporary folder. It then
 * passes the import command and its answers to the host as scripted lines and inspects the
 * resulting drawing database and the captured command-line text. Copy must run before Run, because
 * the script names the saved path, and All is only meaningful after Run has returned. Some tests
 * also read newlandxml.xml from the temp folder, or follow the import with the section view
 * commands in the same script.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using AcadHost;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.DatabaseServices.Styles;
using Autodesk.Gis.Map;

namespace LandXmlInEx.Tests
{
    public class LandXmlInExTests
    {
        /// <summary>
        /// The sample is looked up beside the test binaries, so it must be copied to the output
        /// folder.
        /// </summary>
        static readonly string Sample = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample.xml");

        /// <summary>Runs the lines in a new drawing with the plug-in loaded; returns the drawing and what the command line printed.</summary>
        static (Database db, string output) Run(params string[] lines)
        {
            // Everything the host prints, including message boxes written as "[MessageBox] ...",
            // ends up in this writer, which the tests search for expected and forbidden text.
            var output = new StringWriter();
            var host = new Host(new PeekableReader(lines), output);
            // The database is captured before the script runs so the caller can examine the
            // drawing the commands worked on.
            var db = host.NewDocument().Database;
            host.Load(typeof(LandXmlInEx).Assembly);
            host.Run();
            return (db, output.ToString());
        }

        /// <summary>A copy of a LandXML document in a folder of its own (the import writes its edited copy beside it).</summary>
        /// <summary>Adds A2, a copy of the sample's alignment A1, after it; returns A1.</summary>
        static XElement AddSecondAlignment(XDocument doc)
        {
            // Single throws unless the document holds exactly one Alignment element, so this can
            // be called only once per document.
            var a1 = doc.Descendants().Single(e => e.Name.LocalName == "Alignment");
            // The XElement copy constructor copies the whole subtree, so A2 carries A1's geometry
            // and features unchanged apart from its name.
            var a2 = new XElement(a1);
            a2.SetAttributeValue("name", "A2");
            a1.AddAfterSelf(a2);
            return a1;
        }

        static string Copy(XDocument doc)
        {
            // A new GUID-named folder per call keeps files written beside the input, such as the
            // edited copy, from one test apart from every other test's.
            var dir = Path.Combine(Path.GetTempPath(), "h5-019-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            // The file keeps the name sample.xml; the first test expects the edited copy as
            // sampleedited.xml in this same folder.
            var path = Path.Combine(dir, "sample.xml");
            doc.Save(path);
            return path;
        }

        /// <summary>
        /// The cast goes through object because an unconstrained T cannot be cast to DBObject
        /// directly; every T used must be a DBObject, and erased objects are skipped so only live
        /// ones are counted.
        /// </summary>
        static T[] All<T>(Database db) => db.AllObjects.OfType<T>().Where(o => !((DBObject)(object)o).IsErased).ToArray();

        [Fact]
        public void ImportOfTheExampleBuildsAlignmentPointsSectionsAndSuperelevation()
        {
            var file = Copy(XDocument.Load(Sample));
            var (db, output) = Run("AeccLandXMLInEx", "@file " + file);

            // The summary line counts each imported kind; the sample yields one alignment, two
            // profiles, one surface, five points and one point group.
            Assert.Contains("1 alignment(s), 2 profile(s), 1 surface(s), 5 point(s), 1 point group(s) imported", output);
            var al = Assert.Single(All<Alignment>(db));
            Assert.Equal(120, al.Length, 6);
            Assert.Contains("道路名 = サンプル道路", al.Description);
            Assert.Equal(60, al.DesignSpeeds.Single().Value);
            Assert.Equal(new[] { "FG", "ProfSurf_EG" }, All<Profile>(db).Select(p => p.Name).OrderBy(n => n));
            Assert.EndsWith("線形名=\"A1\"", Assert.Single(All<TinSurface>(db)).Description);

            // The intermediate points: '_' becomes '+', the UDPs come from the file (angle in radians).
            var classes = CivilDocument.GetCivilDocument(db).PointUDPClassifications.Cast<UDPClassification>().ToList();
            // UDPs are searched across all classifications by name; Single fails if "sta" is
            // defined more than once or not at all.
            var udpSta = (UDPString)classes.SelectMany(c => c.UDPs).Single(u => u.Name == "sta");
            var udpAngle = (UDPDouble)classes.SelectMany(c => c.UDPs).Single(u => u.Name == "tangentDirectionAngle");
            var p60 = All<CogoPoint>(db).Single(p => p.PointName == "0+060");
            Assert.Equal("0+060.000", p60.GetUDPValue(udpSta));
            // The file gives the angle in degrees and the UDP stores radians: 84.2704 × π / 180 ≈
            // 1.4708.
            Assert.Equal(84.2704 * Math.PI / 180, p60.GetUDPValue(udpAngle), 9);
            // Eighteen points in all, more than the five intermediate points, since the import
            // adds points of its own.
            Assert.Equal(18, All<CogoPoint>(db).Length);
            var groups = All<PointGroup>(db).ToDictionary(g => g.Name);
            // The intermediate points keep their numbers 1 to 5 in file order.
            Assert.Equal(new uint[] { 1, 2, 3, 4, 5 }, groups["IntermediatePnts"].GetPointNumbers());
            Assert.Equal(3, groups["AlignPI"].GetPointNumbers().Length);
            Assert.Single(groups["60.000000"].GetPointNumbers());

            // Cross-section polylines carry their station in object data; one sample line per station.
            var table = HostMapApplicationServices.Application.ActiveProject.ODTables["nilimCrossSectSurf"];
            var ground = All<Polyline3d>(db).Where(p => p.Layer == "CS_EG_地盤線").ToList();
            // The second field of each polyline's first object data record holds its station; the
            // ground lines come back in creation order as 20 and 60.
            Assert.Equal(new[] { 20.0, 60.0 }, ground.Select(p => table.GetObjectTableRecords(0, p.ObjectId, Autodesk.Gis.Map.Constants.OpenMode.OpenForWrite, true)[0][1].DoubleValue));
            // Each sample line takes its name from a cross section and sits at that section's
            // station.
            Assert.Equal(new[] { "No.1:20", "No.3:60" }, All<SampleLine>(db).Select(s => s.Name + ":" + s.Station));
            Assert.Equal(2, All<Polyline3d>(db).Count(p => p.Layer == "Formation"));

            // Superelevation from the CSV the import wrote: the curve's critical stations with their slopes.
            var curve = al.SuperelevationCurves.Single(c => c.Name == "Curve.1");
            // Rounding to 8 places lets stations that are thirds, such as 40.666… and 99.333…,
            // compare equal to the written literals.
            Assert.Equal(new[] { 30, 36, 40.66666667, 50, 90, 99.33333333, 104, 110 }, curve.CriticalStations.Select(s => Math.Round(s.Station, 8)));
            // Station 50 is where full superelevation holds: the left lane rises at +6% and the
            // right falls at −6%.
            var full = curve.CriticalStations.Single(s => s.Station == 50);
            Assert.Equal(0.06, full.GetSlope(SuperelevationCrossSegmentType.LeftOutLaneCrossSlope), 9);
            Assert.Equal(-0.06, full.GetSlope(SuperelevationCrossSegmentType.RightOutLaneCrossSlope), 9);

            // The edited copy (one duplicate surface point moved) was deleted after the import.
            Assert.False(File.Exists(Path.Combine(Path.GetDirectoryName(file), "sampleedited.xml")));
            // Surface point 9 carries the moved X, 1050.001, which shows the surface was built
            // from the edited copy before that copy was removed.
            Assert.Equal(1050.001, Assert.Single(All<TinSurface>(db)).Points[9].X, 6);
        }

        [Fact]
        public void RepeatedCrossSectionNamesGetRisingSerialNumbers()
        {
            var doc = XDocument.Load(Sample);
            var sects = doc.Descendants().Where(e => e.Name.LocalName == "CrossSect").ToList();
            // The copy of the second section is moved to station 40 and inserted after the first,
            // so stations run 20, 40, 60 in document order.
            var third = new XElement(sects[1]);
            third.SetAttributeValue("sta", "40");
            sects[0].AddAfterSelf(third);
            // With all three sections sharing the name No.1, the import must keep the first as is
            // and suffix the others _2 and _3 in station order.
            foreach (var c in doc.Descendants().Where(e => e.Name.LocalName == "CrossSect")) c.SetAttributeValue("name", "No.1");
            var (db, _) = Run("AeccLandXMLInEx", "@file " + Copy(doc));
            Assert.Equal(new[] { "No.1:20", "No.1_2:40", "No.1_3:60" }, All<SampleLine>(db).OrderBy(s => s.Station).Select(s => s.Name + ":" + s.Station));
        }

        [Fact]
        public void FileWithTwoAlignmentsImportsTheOnePickedInTheSelectionForm()
        {
            var doc = XDocument.Load(Sample);
            AddSecondAlignment(doc);
            var road = doc.Descendants().Single(e => e.Name.LocalName == "Roadway");
            var road2 = new XElement(road);
            road2.SetAttributeValue("alignmentRefs", "A2");
            road.AddAfterSelf(road2);
            // Index 1 in cbAlignment picks A2, the second alignment, and clicking btnSelect
            // confirms the form.
            var (db, output) = Run("AeccLandXMLInEx", "@file " + Copy(doc), "@select cbAlignment=1", "@click btnSelect");

            Assert.Equal("A2", Assert.Single(All<Alignment>(db)).Name);
            // The rewritten LandXML in the temp folder keeps only the picked alignment.
            var written = XDocument.Load(Path.Combine(Path.GetTempPath(), "newlandxml.xml"));
            Assert.Equal(new[] { "A2" }, written.Descendants().Where(e => e.Name.LocalName == "Alignment").Select(e => (string)e.Attribute("name")));
            Assert.DoesNotContain("正しく読み込まれない可能性があります", output);
            Assert.DoesNotContain("[MessageBox] Error", output);
            // The Roadway copied for A2 brings along both cross sections, so two sample lines are
            // expected.
            Assert.Equal(2, All<SampleLine>(db).Length);
        }

        [Fact]
        public void InputNamedEditedThatNeedsNoChangeIsKeptAfterTheImport()
        {
            var doc = XDocument.Load(Sample);
            // The last P element is rewritten so that, as the test name states, the import has
            // nothing to edit.
            doc.Descendants(doc.Root.Name.Namespace + "P").Last().Value = "2010 1060 49.5";
            var copy = Copy(doc);
            // The input is renamed so that its name ends in "edited", like an edited copy, and the
            // test checks that it survives the import.
            var input = Path.Combine(Path.GetDirectoryName(copy), "roadedited.xml");
            File.Move(copy, input);
            var (db, _) = Run("AeccLandXMLInEx", "@file " + input);

            Assert.Single(All<Alignment>(db));
            Assert.True(File.Exists(input));
        }

        [Fact]
        public void FileWithTwoAlignmentsAndOptionalNamesLeftOutImportsThePickedOne()
        {
            var doc = XDocument.Load(Sample);
            XNamespace ns = doc.Root.Name.Namespace;
            // AddSecondAlignment returns A1, so Parent is the Alignments container;
            // SetAttributeValue with null removes the name attribute rather than writing an empty
            // one.
            AddSecondAlignment(doc).Parent.SetAttributeValue("name", null);
            var cg = doc.Root.Element(ns + "CgPoints");
            cg.SetAttributeValue("name", null);
            // An empty second CgPoints group is added so that the import sees more than one point
            // group without names.
            cg.AddAfterSelf(new XElement(ns + "CgPoints"));
            doc.Root.Element(ns + "Surfaces").SetAttributeValue("name", null);
            var (db, output) = Run("AeccLandXMLInEx", "@file " + Copy(doc), "@select cbAlignment=0", "@click btnSelect");

            Assert.Equal("A1", Assert.Single(All<Alignment>(db)).Name);
            Assert.DoesNotContain("[MessageBox] Error", output);
            var written = XDocument.Load(Path.Combine(Path.GetTempPath(), "newlandxml.xml"));
            // Element returns the first CgPoints, which must still hold all five points of the
            // sample.
            Assert.Equal(5, written.Root.Element(ns + "CgPoints").Elements(ns + "CgPoint").Count());
        }

        [Fact]
        public void OkWithNoAlignmentSelectedInTheSelectionFormImportsNothing()
        {
            var doc = XDocument.Load(Sample);
            AddSecondAlignment(doc);
            // Index −1 sends OK with nothing chosen; the import must then stop without adding an
            // alignment or printing an exception.
            var (db, output) = Run("AeccLandXMLInEx", "@file " + Copy(doc), "@select cbAlignment=-1", "@click btnSelect");

            Assert.Empty(All<Alignment>(db));
            Assert.DoesNotContain("Exception", output);
        }

        [Fact]
        public void SecondImportIntoTheSameDrawingIsCommitted()
        {
            var file = Copy(XDocument.Load(Sample));
            // The same file is imported twice into one drawing; four sample lines, two per run,
            // show that the second import's transaction was committed too.
            var (db, output) = Run("AeccLandXMLInEx", "@file " + file, "AeccLandXMLInEx", "@file " + file);

            Assert.DoesNotContain("[MessageBox] Error", output);
            Assert.Equal(4, All<SampleLine>(db).Length);
        }

        [Fact]
        public void CrossSectionsOfAnAlignmentStartingAt1000GetPointsSampleLinesAndSolidsAtTheirStations()
        {
            var doc = XDocument.Load(Sample);
            XNamespace ns = doc.Root.Name.Namespace;
            // Moving the start station to 1000 and shifting every cross section by 1000 keeps each
            // section at the same spot along the alignment.
            doc.Descendants(ns + "Alignment").Single().SetAttributeValue("staStart", "1000");
            foreach (var c in doc.Descendants(ns + "CrossSect")) c.SetAttributeValue("sta", (double)c.Attribute("sta") + 1000);
            doc.Descendants(ns + "CrossSectSurf").Remove();
            // After the import, the same script places section views at point 1000,1900 and then
            // adds all objects to them.
            var (db, _) = Run("AeccLandXMLInEx", "@file " + Copy(doc), "AeccLandSectionView", "1000,1900", "AeccAddObjectToSectionView", "ALL");

            Assert.Equal(new[] { "No.1:1020", "No.3:1060" }, All<SampleLine>(db).Select(s => s.Name + ":" + s.Station));
            var cl = All<CogoPoint>(db).Single(p => p.PointName.StartsWith("sta1020"));
            // The centre-line point at station 1020 must lie at easting 1020.
            Assert.Equal(1020, cl.Easting, 6);
            // On the first tangent (due east) each solid is 0.2 long in X.
            Assert.All(All<Solid3d>(db).Where(s => s.GeometricExtents.MaxPoint.X < 1030), s => Assert.Equal(0.2, s.GeometricExtents.MaxPoint.X - s.GeometricExtents.MinPoint.X, 6));
        }

        [Fact]
        public void CrossSectionsGivingOnlyOneOfTheOffsetsDrawEachOwnPair()
        {
            var doc = XDocument.Load(Sample);
            XNamespace ns = doc.Root.Name.Namespace;
            // The fhOffset property is given only on the last cross section, so the two sections
            // differ in which offsets they carry.
            doc.Descendants(ns + "CrossSect").Last().AddFirst(new XElement(ns + "Feature",
                new XElement(ns + "Property", new XAttribute("label", "fhOffset"), new XAttribute("value", "0.3"))));
            var (db, output) = Run("AeccLandXMLInEx", "@file " + Copy(doc));

            Assert.DoesNotContain("[MessageBox] Error", output);
            // Rises are rounded to 6 places so the exact sequence can be compared: one pair per
            // section, 0 and 0.5 for the first and 0 and 0.3 for the second.
            var rises = All<Polyline3d>(db).Where(p => p.Layer == "Formation").Select(p => Math.Round(p.GeometricExtents.MaxPoint.Z - p.GeometricExtents.MinPoint.Z, 6));
            Assert.Equal(new[] { 0, 0.5, 0, 0.3 }, rises);
        }

        [Fact]
        public void SectionViewsAreMadeAtThePointAndGetTheSolidsOfTheirStation()
        {
            var (db, output) = Run("AeccLandXMLInEx", "@file " + Copy(XDocument.Load(Sample)),
                "AeccLandSectionView", "1000,1900", "AeccAddObjectToSectionView", "ALL");

            var views = All<SectionView>(db).OrderBy(v => v.Location.X).ToList();
            // The first view sits at the picked point and the second 38 units further along X on
            // the same Y.
            Assert.Equal(new[] { new Point3d(1000, 1900, 0), new Point3d(1038, 1900, 0) }, views.Select(v => v.Location));
            Assert.Equal(new[] { "No.1", "No.3" }, views.Select(v => ((SampleLine)v.ParentEntityId.GetObject(OpenMode.ForRead)).Name));
            Assert.All(views, v => Assert.Single(v.Sections));

            var solids = All<Solid3d>(db);
            // Six solids in all, three per section, each on the SolidForSection layer.
            Assert.Equal(6, solids.Length);
            Assert.All(solids, s => Assert.Equal("SolidForSection", s.Layer));
            foreach (var v in views)
            {
                double x = ((SampleLine)v.ParentEntityId.GetObject(OpenMode.ForRead)).Vertices[0].X;
                // A solid belongs to a view when its minimum X lies within 2 of the X of that
                // view's sample line's first vertex.
                var own = solids.Where(s => Math.Abs(s.GeometricExtents.MinPoint.X - x) < 2).Select(s => s.ObjectId).ToList();
                Assert.Equal(3, own.Count);
                // xUnit's Subset checks that the second set lies within the first, so each view's
                // projected objects must include its three solids.
                Assert.Subset(v.ProjectedObjectIds.ToHashSet(), own.ToHashSet());
            }
            Assert.Contains("Command: PROJECTOBJECTSTOMULTISECT", output);
        }

        [Fact]
        public void DesignPointsAboveTheProfileGetItsHeightAlsoBeforeItsStart()
        {
            var doc = XDocument.Load(Sample);
            XNamespace ns = doc.Root.Name.Namespace;
            // The first PVI moves the FG profile's start to station 30 at elevation 50.60.
            doc.Descendants(ns + "PVI").First().Value = "30 50.60";
            var left = doc.Descendants(ns + "DesignCrossSectSurf").First();
            left.AddFirst(new XElement(ns + "Feature", new XElement(ns + "Property", new XAttribute("label", "heightType"), new XAttribute("value", "fhOffset"))));
            // With heightType fhOffset, the first left design point's −0.07 becomes a height
            // offset from the profile.
            left.Elements(ns + "CrossSectPnt").First().Value = "-3.5 -0.07";
            var (db, _) = Run("AeccLandXMLInEx", "@file " + Copy(doc));

            // Station 20 lies before the FG profile's start (30, elevation 50.60): the point stands on that height, like the polyline's vertex.
            var l1 = All<CogoPoint>(db).Single(p => p.PointName == "CS_20.000000_Carriageway_車道_L1");
            // Station 20 lies before the profile starts, so the start elevation is used: 50.60 +
            // (−0.07) = 50.53.
            Assert.Equal(50.53, l1.Elevation, 6);
            Assert.Contains(All<Polyline3d>(db), p => p.Layer == "CS_Carriageway_車道" && Math.Abs(p.StartPoint.Z - 50.53) < 1e-6);
        }

        [Fact]
        public void SlopeListOfAnAlignmentStartingAt1000IsInterpolatedAtEachElementEnd()
        {
            var doc = XDocument.Load(Sample);
            XNamespace ns = doc.Root.Name.Namespace;
            var al = doc.Descendants(ns + "Alignment").Single();
            al.SetAttributeValue("staStart", "1000");
            doc.Descendants(ns + "Superelevation").Single().Remove();
            var config = al.Elements(ns + "Feature").Single(f => (string)f.Attribute("name") == "SuperelevationConfig");
            // Turning on useSlopeList and removing the Superelevation element makes the slope list
            // the only source of cross slopes.
            config.Elements().Single(p => (string)p.Attribute("label") == "useSlopeList").SetAttributeValue("value", "true");
            config.AddAfterSelf(new XElement(ns + "Feature", new XAttribute("name", "SlopeList"),
                new[] { "1000 -2 2", "1100 8 -8", "1120 -2 2" }.Select(v => new XElement(ns + "Property", new XAttribute("label", "slope"), new XAttribute("value", v)))));
            var (db, _) = Run("AeccLandXMLInEx", "@file " + Copy(doc));

            // The curve runs from 1050 to 1090; both its ends lie between the slope stations 1000 and 1100.
            var stations = Assert.Single(All<Alignment>(db)).SuperelevationCurves.SelectMany(c => c.CriticalStations).OrderBy(s => s.Station).ToList();
            Assert.Equal(new double[] { 1000, 1000, 1050, 1050, 1090, 1090, 1100, 1120, 1120 }, stations.Select(s => s.Station));
            // stations[4] is at 1090, between the list rows 1000 (−2) and 1100 (8): −2 + 0.9 × (8
            // − (−2)) = 7%, so 0.07.
            Assert.Equal(0.07, stations[4].GetSlope(SuperelevationCrossSegmentType.LeftOutLaneCrossSlope), 9);
        }

        [Fact]
        public void AlignmentEndingInARightHandCurveEndsOnNormalCrown()
        {
            var doc = XDocument.Load(Sample);
            XNamespace ns = doc.Root.Name.Namespace;
            var al = doc.Descendants(ns + "Alignment").Single();
            al.SetAttributeValue("length", "130");
            // The added clockwise curve, 10 long, ends the alignment at station 130, which is why
            // length is raised from 120 to 130.
            al.Element(ns + "CoordGeom").Add(new XElement(ns + "Curve", new XAttribute("rot", "cw"), new XAttribute("length", "10"), new XAttribute("radius", "100"),
                new XElement(ns + "Start", "2019.576450869 1116.573664051"), new XElement(ns + "Center", "1927.470393 1155.515516"), new XElement(ns + "End", "2022.997 1126.005")));
            var (db, _) = Run("AeccLandXMLInEx", "@file " + Copy(doc));

            var end = Assert.Single(All<Alignment>(db)).SuperelevationCurves.Single(c => c.Name == "").CriticalStations.Last();
            // The last critical station must fall on the alignment end, with both lanes back at
            // −2%.
            Assert.Equal(130, end.Station, 6);
            Assert.Equal(-0.02, end.GetSlope(SuperelevationCrossSegmentType.LeftOutLaneCrossSlope), 9);
            Assert.Equal(-0.02, end.GetSlope(SuperelevationCrossSegmentType.RightOutLaneCrossSlope), 9);
        }

        [Fact]
        public void SectionViewCommandGivesBackTheRemovedStylesWithTheirSettings()
        {
            var host = new Host(new PeekableReader(new[] { "AeccLandXMLInEx", "@file " + Copy(XDocument.Load(Sample)), "AeccLandSectionView", "1000,1900" }), new StringWriter());
            var db = host.NewDocument().Database;
            var styles = CivilDocument.GetCivilDocument(db).Styles.SectionViewStyles;
            // Both styles exist before the plug-in is loaded and the command runs, so the command
            // meets them already in the drawing.
            styles.Add("MLIT_20-横断ビュー スタイル");
            ((SectionViewStyle)styles.Add("自作").GetObject(OpenMode.ForWrite)).Description = "1:200";
            host.Load(typeof(LandXmlInEx).Assembly);
            host.Run();

            Assert.Equal(2, All<SectionView>(db).Length);
            // The style's Description must still read 1:200 after the command has run.
            Assert.Equal("1:200", ((SectionViewStyle)styles["自作"].GetObject(OpenMode.ForRead)).Description);
        }

        [Fact]
        public void SectionViewCommandInADrawingWithoutSampleLinesSaysSo()
        {
            var (db, output) = Run("AeccLandSectionView");
            // The message must be printed, and no section view made, when the drawing has no
            // sample lines.
            Assert.Contains("抽出ライン情報がありません。", output);
            Assert.Empty(All<SectionView>(db));
        }
    }
}
