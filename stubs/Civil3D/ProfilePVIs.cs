// Stand-in for Civil 3D's managed profile PVIs (AeccDbMgd Profile.PVIs, ProfilePVI grades and vertical curve):
// the profile's PVIs in station order, each with its grades and the length of its vertical curve.
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Civil.DatabaseServices
{
    public partial class Profile
    {
        public ProfilePVICollection PVIs => new ProfilePVICollection(this);
    }

    public class ProfilePVICollection : IEnumerable<ProfilePVI>
    {
        readonly List<ProfilePVI> items;
        internal ProfilePVICollection(Profile p)
        {
            items = p.PVIList.OrderBy(x => x.Station).ToList();
            for (int i = 0; i < items.Count; i++) { items[i].profile = p; items[i].index = i; }
        }
        public int Count => items.Count;
        public ProfilePVI this[int index] => items[index];
        public IEnumerator<ProfilePVI> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
    }

    public partial class ProfilePVI
    {
        internal Profile profile; internal int index;
        public double GradeIn => profile.GradeIn(index);
        public double GradeOut => profile.GradeOut(index);
        /// <summary>The vertical curve at this PVI, null where there is none.</summary>
        public ProfileVerticalCurve VerticalCurve
        {
            get { profile.CurveEnds(index, out double b, out double e); return e > b ? new ProfileVerticalCurve(b, e) : null; }
        }
    }

    public class ProfileVerticalCurve
    {
        internal ProfileVerticalCurve(double start, double end) { StartStation = start; EndStation = end; }
        public double StartStation { get; }
        public double EndStation { get; }
        public double Length => EndStation - StartStation;
    }
}
