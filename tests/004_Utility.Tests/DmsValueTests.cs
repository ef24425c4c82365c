/*
 * Checks that DmsValue splits decimal degrees into degree, minute and second parts and sums them
 * back, including a value just under a whole minute and the sign of negative angles.
 */
using Utility.CMath;

namespace Utility.Tests
{
    public class DmsValueTests
    {
        [Fact]
        public void DegreesSplitIntoDegreesMinutesSeconds()
        {
            var v = new DmsValue(35.6812);
            Assert.Equal(35, v.Degree);
            Assert.Equal(40, v.Minute);
            // 0.6812° × 60 = 40.872′, so Minute is 40, and 0.872 × 60 = 52.32″.
            Assert.Equal(52.32, v.Second, 6);
        }

        [Fact]
        public void DegreesMinutesSecondsSumToDegrees()
        {
            Assert.Equal(139.7671, new DmsValue(139, 46, 1.56).Value, 9);
        }

        [Fact]
        public void ValueJustUnderAWholeMinuteKeepsTheMinute()
        {
            // 29.999999999 minutes must come out as Minute 30, not 29.
            var v = new DmsValue(12.0 + 29.999999999 / 60);
            Assert.Equal(12, v.Degree);
            Assert.Equal(30, v.Minute);
        }

        [Fact]
        public void NegativeValueTruncatesEachPartTowardZero()
        {
            var v = new DmsValue(-1.5);
            Assert.Equal(-1, v.Degree);
            Assert.Equal(-30, v.Minute);
            Assert.Equal(0, v.Second, 6);
            Assert.Equal(-1.5, v.Value, 6);
        }
    }
}
