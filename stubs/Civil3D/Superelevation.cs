// Stand-in for Civil 3D's alignment superelevation (AeccDbMgd): Alignment.SuperelevationCurves, the curves'
// critical stations and their cross slopes. The alignment keeps the curves in the drawing file, each a list of
// critical stations with the slope of each cross segment (fractions, negative falling away from the crown).
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;

namespace Autodesk.Civil.DatabaseServices
{
    public enum SuperelevationCrossSegmentType
    {
        LeftOutShoulderCrossSlope = 1, LeftOutLaneCrossSlope = 2, LeftInLaneCrossSlope = 3, LeftInShoulderCrossSlope = 4,
        RightInShoulderCrossSlope = 5, RightInLaneCrossSlope = 6, RightOutLaneCrossSlope = 7, RightOutShoulderCrossSlope = 8,
        SuperLeft = 9, SuperRight = 10,
    }

    public partial class Alignment
    {
        [JsonProperty("Superelevation", DefaultValueHandling = DefaultValueHandling.Ignore)]
        internal List<SuperelevationCurve> superelevation = new List<SuperelevationCurve>();
        public SuperelevationCurveCollection SuperelevationCurves => new SuperelevationCurveCollection(superelevation);
    }

    public partial class SuperelevationCurveCollection : IEnumerable<SuperelevationCurve>
    {
        readonly List<SuperelevationCurve> items;
        internal SuperelevationCurveCollection(List<SuperelevationCurve> items) { this.items = items; }
        public int Count => items.Count;
        public SuperelevationCurve this[int index] => items[index];
        public IEnumerator<SuperelevationCurve> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
    }

    public class SuperelevationCurve
    {
        [JsonProperty] public string Name { get; set; } = "";
        [JsonProperty("CriticalStations")] internal List<SuperelevationCriticalStation> stations = new List<SuperelevationCriticalStation>();
        /// <summary>The curve's critical stations in ascending station.</summary>
        [JsonIgnore] public IEnumerable<SuperelevationCriticalStation> CriticalStations => stations.OrderBy(s => s.Station).ToList();
    }

    public class SuperelevationCriticalStation
    {
        [JsonProperty] public double Station { get; set; }
        [JsonProperty("Slopes")] internal Dictionary<SuperelevationCrossSegmentType, double> slopes = new Dictionary<SuperelevationCrossSegmentType, double>();
        public double GetSlope(SuperelevationCrossSegmentType segmentType) => slopes.TryGetValue(segmentType, out var s) ? s : 0;
        public void SetSlope(SuperelevationCrossSegmentType segmentType, double slope) => slopes[segmentType] = slope;
    }
}
