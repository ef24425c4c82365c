/*
 * Exercises the geometry and drawing helpers of Legacy.Autocad.Lib: point-collection
 * de-duplication, averaging and extremes, angle and polar calculations, and layer, entity and
 * Civil point-style lookups run inside a transaction against a blank drawing from the in-process
 * host.
 */
using System;
using System.IO;
using AcadHost;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.ApplicationServices;
using Legacy.Autocad.Lib;

namespace Legacy.Tests
{
    public class LegacyTests
    {
        /// <summary>
        /// A host with no script lines is used only to supply an empty database.
        /// </summary>
        static Database NewDrawing() => new Host(new PeekableReader(new string[0]), new StringWriter()).NewDocument().Database;

        [Fact]
        public void NormalizeKeepsFirstOccurrencesInOrder()
        {
            Point3d a = new Point3d(0, 0, 0), b = new Point3d(1, 2, 3), c = new Point3d(5, 5, 5);
            var pts = new Point3dCollection(new[] { a, b, a, c, b });
            // Normalize drops repeats but keeps each first occurrence where it stood: a, b, a, c,
            // b becomes a, b, c.
            pts.Normalize();
            Assert.Equal(new[] { a, b, c }, pts.ToList());
            Assert.Equal(c, pts.Reverse().First());
        }

        [Fact]
        public void MidPointAveragesOnlyMatchingPointsAndRejectsNone()
        {
            var pts = new Point3dCollection(new[] { new Point3d(0, 0, 0), new Point3d(2, 4, 6), new Point3d(100, 0, 0) });
            // Only the first two points pass the filter, so their average is (1, 2, 3); the point
            // at X 100 is ignored.
            Assert.Equal(new Point3d(1, 2, 3), pts.GetMidPoint(p => p.X < 50));
            Assert.Equal(100, pts.MaxX());
            // When no point matches, GetMidPoint throws InvalidOperationException; Last on an
            // empty collection throws IndexOutOfRangeException.
            Assert.Throws<InvalidOperationException>(() => pts.GetMidPoint(p => p.X > 500));
            Assert.Throws<IndexOutOfRangeException>(() => new Point3dCollection().Last());
        }

        [Fact]
        public void AngleAndPolarOfPoints()
        {
            // From (1,1) to (1,0) points straight down, which comes out as 3π/2 rather than −π/2.
            Assert.Equal(3 * Math.PI / 2, new Point3d(1, 1, 0).AngleTo(new Point3d(1, 0, 0)), 12);
            // Points that differ only in Z give an angle of 0.
            Assert.Equal(0, GeomUtil.AngleTo(new Point3d(1, 1, 0), new Point3d(1, 1, 5)));
            // Polar moves 2 units at π/2 within the XY plane and keeps Z at 7.
            Assert.Equal(new Point3d(1, 3, 7), new Point3d(1, 1, 7).Polar(2, Math.PI / 2));
            Assert.True(GeomUtil.IsEqualAngle(0, 2 * Math.PI));
            // With false and Tolerance.Global passed, 0 and 2π no longer count as the same angle.
            Assert.False(GeomUtil.IsEqualAngle(0, 2 * Math.PI, false, Tolerance.Global));
            // IsCCW gives −1 for the turn (0,0) → (1,0) → (0,1) and 1 when the third point doubles
            // back along the line.
            Assert.Equal(-1, GeomUtil.IsCCW(new Point3d(0, 0, 0), new Point3d(1, 0, 0), new Point3d(0, 1, 0)));
            Assert.Equal(1, GeomUtil.IsCCW(new Point3d(0, 0, 0), new Point3d(1, 0, 0), new Point3d(-1, 0, 0)));
        }

        [Fact]
        public void LayerIsCreatedFoundCaseInsensitivelyAndSwitchedOff()
        {
            var db = NewDrawing();
            using (var tr = db.TransactionManager.StartTransaction())
            {
                var id = LayerUtil.Create("Cross-Sections", 3, db, tr);
                // Find matches layer names without regard to case and returns a null id for a name
                // that does not exist.
                Assert.Equal(id, LayerUtil.Find("CROSS-SECTIONS", db, tr));
                Assert.True(LayerUtil.Find("missing", db, tr).IsNull);
                LayerUtil.ChangeVisible("cross-sections", db, tr, false);
                // The layer is switched off through a lower-case name, and colour index 3 from
                // Create stays set.
                Assert.True(LayerUtil.GetLayerIsOff(id, db, tr));
                Assert.Equal(3, ((LayerTableRecord)tr.GetObject(id, OpenMode.ForRead)).Color.ColorIndex);
                tr.Commit();
            }
        }

        [Fact]
        public void EntitiesAreHiddenAndErasedThroughTheTransaction()
        {
            var db = NewDrawing();
            using (var tr = db.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite);
                var ids = new ObjectIdCollection();
                foreach (var x in new[] { 1.0, 2.0 })
                {
                    var line = new Line(new Point3d(0, 0, 0), new Point3d(x, 0, 0));
                    ids.Add(ms.AppendEntity(line));
                    tr.AddNewlyCreatedDBObject(line, true);
                }
                // Hiding and erasing both go through the open transaction, so the results can be
                // checked before the commit.
                EntityUtil.ShowEntities(ids, tr, false);
                Assert.False(((Entity)tr.GetObject(ids[1], OpenMode.ForRead)).Visible);
                EntityUtil.EraseEntities(ids, tr);
                Assert.True(ids[0].IsErased && ids[1].IsErased);
                tr.Commit();
            }
        }

        [Fact]
        public void PointStyleIsFoundByExactName()
        {
            var db = NewDrawing();
            // CivilApplication.ActiveDocument is the document NewDrawing just made, so its point
            // styles are the ones searched.
            var styles = CivilApplication.ActiveDocument.Styles.PointStyles;
            styles.Add("Basic");
            var id = styles.Add("断面点");
            using (var tr = db.TransactionManager.StartTransaction())
            {
                Assert.Equal(id, StyleUtil.FindPointStyle(tr, "断面点"));
                // Point styles are matched by exact, case-sensitive name, and a point style's name
                // does not turn up as a label style.
                Assert.True(StyleUtil.FindPointStyle(tr, "basic").IsNull);
                Assert.True(StyleUtil.FindLabelStyle(tr, "Basic").IsNull);
            }
        }
    }
}
