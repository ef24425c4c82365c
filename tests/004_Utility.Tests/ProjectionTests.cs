using CoordinateSystem;
using CoordinateSystem.AutoCAD;
using Utility.CMath;

namespace Utility.Tests
{
    public class ProjectionTests
    {
        static Vector3D ToZone(string dest, double lonDeg, double latDeg)
        {
            var p = new Projection { SrcCSCode = "LL-JGD2K", DestCSCode = dest };
            return p.TransformsPointToDest(new Vector3D(lonDeg, latDeg, 0));
        }

        // Expected values: zone origins are (0,0) by definition; 37°N on zone VII's meridian lies
        // 0.9999 x the GRS80 meridian arc from 36°N (numerical integral: 110957.2076 m); the zone II
        // point was worked out independently with Redfearn's series (sub-millimetre this close).
        [Fact]
        public void GeographicToPlaneRectangularZonesTwoAndSeven()
        {
            var origin = ToZone("JGD2K-02-7P", 131, 33);
            Assert.Equal(0, origin.X, 4);
            Assert.Equal(0, origin.Y, 4);

            var onMeridian = ToZone("JGD2K-07", 137 + 10 / 60.0, 37);
            Assert.Equal(0, onMeridian.X, 4);
            Assert.Equal(110957.2076, onMeridian.Y, 3);

            var fukuoka = ToZone("JGD2K-02-7P", 130 + 24 / 60.0 + 30 / 3600.0, 33 + 35 / 60.0 + 20 / 3600.0);
            Assert.Equal(-54917.803, fukuoka.X, 2);
            Assert.Equal(65463.840, fukuoka.Y, 2);
        }

        [Fact]
        public void OldTokyoDatumIsShiftedBeforeProjecting()
        {
            // The same numbers read on the Tokyo datum lie about 0.35 km north-west of their JGD2000 place.
            var jgd = ToZone("JGD2K-09", 139 + 46 / 60.0, 35 + 40 / 60.0);
            var p = new Projection { SrcCSCode = "LL-JPNGSI-Grid", DestCSCode = "JGD2K-09" };
            var tokyo = p.TransformsPointToDest(new Vector3D(139 + 46 / 60.0, 35 + 40 / 60.0, 0));
            Assert.InRange(tokyo.Y - jgd.Y, 340, 370);
            Assert.InRange(tokyo.X - jgd.X, -300, -270);
        }

        [Fact]
        public void TokyoDatumZoneCodesWrittenBy019AreRead()
        {
            // Zone origins IX (36°N 139°50'E) and XVIII (20°N 136°E) on the Tokyo datum are (0, 0) there.
            var ix = new Projection { SrcCSCode = "LL-JPNGSI-Grid", DestCSCode = "JPNGSI09-7" }.TransformsPointToDest(new Vector3D(139 + 50 / 60.0, 36, 0));
            var xviii = new Projection { SrcCSCode = "LL-JPNGSI-Grid", DestCSCode = "JPNGSI18-7-C" }.TransformsPointToDest(new Vector3D(136, 20, 0));
            foreach (double v in new[] { ix.X, ix.Y, xviii.X, xviii.Y }) Assert.Equal(0, v, 4);
        }

        [Fact]
        public void UnknownCodeThrowsProjectionException()
        {
            Assert.Throws<ProjectionException>(() => new Projection { DestCSCode = "UTM-54N" });
        }
    }
}
