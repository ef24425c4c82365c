// Stand-in for Civil 3D's alignment design speeds (Autodesk.Civil.DatabaseServices.DesignSpeedCollection,
// DesignSpeed): speeds by station, kept with the alignment in the drawing file.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;

namespace Autodesk.Civil.DatabaseServices
{
    /// <summary>
    /// Design speeds by station. Each collection wraps the alignment's own list, so Add writes to
    /// the alignment; Add replaces any speed at an equal station, and enumeration sorts by station.
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class DesignSpeed
    {
        [JsonProperty] public double Station { get; set; }
        [JsonProperty] public double Value { get; set; }
    }

    public class DesignSpeedCollection : IEnumerable<DesignSpeed>
    {
        readonly List<DesignSpeed> items;
        internal DesignSpeedCollection(List<DesignSpeed> items) { this.items = items; }
        public int Count => items.Count;
        public DesignSpeed Add(double station, double value)
        {
            var d = new DesignSpeed { Station = station, Value = value };
            items.RemoveAll(x => x.Station == station);
            items.Add(d);
            return d;
        }
        public IEnumerator<DesignSpeed> GetEnumerator() => items.OrderBy(d => d.Station).GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public partial class Alignment
    {
        [JsonProperty("DesignSpeeds", DefaultValueHandling = DefaultValueHandling.Ignore)]
        internal List<DesignSpeed> designSpeeds = new List<DesignSpeed>();
        public DesignSpeedCollection DesignSpeeds => new DesignSpeedCollection(designSpeeds);
    }
}
