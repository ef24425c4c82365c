// Stand-in for the subassembly runtime of Civil 3D (Autodesk.Civil.Runtime in AeccDbMgd): the corridor state a
// subassembly is called with (input/output parameter collections, the current station, offset and elevation, the
// points, links and shapes of the applied subassembly, messages) and IntersectSurface, which follows a grade from
// a point to the target surface across the baseline alignment. The host's SUBASSEMBLY command fills it.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;

namespace Autodesk.Civil.Runtime
{
    public enum ParamAccessType { Input = 1, Output = 2 }
    public enum ParamLogicalNameType { Alignment = 1, Surface = 2, Profile = 3, OffsetTarget = 4 }
    public enum CorridorMode { Design = 0, Layout = 1 }
    public enum CorridorError
    {
        ParamError = -2147221465,
        TooManyBenches = -2147221466,
        BenchDitchModifiableStockSubassembly_NoSURFACE = -2147221467,
        ValueTooLarge = -2147221480,
        ValueInABadPosition = -2147221482,
        ValueShouldNotBeLessThanZero = -2147221484,
        NoIntersection = -2147221499,
        ParamNotFound = -2147221500,
    }

    /// <summary>One named parameter of a subassembly, input or output.</summary>
    public abstract class ParamBase
    {
        public string Key { get; internal set; }
        public ParamAccessType Access { get; set; } = ParamAccessType.Input;
        public abstract object ValueObject { get; }
    }
    public abstract class Param<T> : ParamBase
    {
        public T Value { get; set; }
        public override object ValueObject => Value;
    }
    public class ParamLong : Param<int> { }
    public class ParamDouble : Param<double> { }
    public class ParamString : Param<string> { }
    public class ParamBool : Param<bool> { }
    public class ParamObjectId : Param<ObjectId> { }
    /// <summary>An offset target of a width parameter: the alignment (or other object) the width follows.</summary>
    public class WidthOffsetTarget
    {
        public WidthOffsetTarget(ObjectId id) { TargetId = id; }
        public ObjectId TargetId { get; }
    }
    public class ParamOffsetTarget : Param<WidthOffsetTarget> { }

    /// <summary>The parameters of one kind, by name (case ignored). Add on an existing name changes its value
    /// and returns it; Value of a missing name throws.</summary>
    public abstract class ParamCollection<TParam, TValue> : IEnumerable<TParam> where TParam : Param<TValue>, new()
    {
        readonly List<TParam> items = new List<TParam>();
        public TParam Add(string key, TValue value)
        {
            var p = Find(key);
            if (p == null) { p = new TParam { Key = key }; items.Add(p); }
            p.Value = value;
            return p;
        }
        public TParam Find(string key) => items.FirstOrDefault(p => string.Equals(p.Key, key, StringComparison.OrdinalIgnoreCase));
        public bool Contains(string key) => Find(key) != null;
        public TValue Value(string key)
        {
            var p = Find(key);
            if (p == null) throw new ArgumentException("Parameter not found: " + key, nameof(key));
            return p.Value;
        }
        public int Count => items.Count;
        public void Clear() => items.Clear();
        public IEnumerator<TParam> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
    }
    public class ParamLongCollection : ParamCollection<ParamLong, int> { }
    public class ParamDoubleCollection : ParamCollection<ParamDouble, double> { }
    public class ParamStringCollection : ParamCollection<ParamString, string> { }
    public class ParamBoolCollection : ParamCollection<ParamBool, bool> { }
    public class ParamAlignmentCollection : ParamCollection<ParamObjectId, ObjectId> { }
    public class ParamSurfaceCollection : ParamCollection<ParamObjectId, ObjectId> { }
    public class ParamProfileCollection : ParamCollection<ParamObjectId, ObjectId> { }
    public class ParamOffsetTargetCollection : ParamCollection<ParamOffsetTarget, WidthOffsetTarget> { }

    /// <summary>An error, warning or message a subassembly recorded while it was called.</summary>
    public class CorridorMessage
    {
        public string Level { get; set; }
        public int Number { get; set; }
        public string Description { get; set; }
        public string Source { get; set; }
        public override string ToString() => Level + (Number != 0 ? " " + Number : "") + ": " + Description + (string.IsNullOrEmpty(Source) ? "" : " (" + Source + ")");
    }

    /// <summary>The state of the corridor at the station where one subassembly is applied.</summary>
    public sealed class CorridorState
    {
        public CorridorState(Database db) { Database = db; }
        public Database Database { get; }
        public ParamLongCollection ParamsLong { get; } = new ParamLongCollection();
        public ParamDoubleCollection ParamsDouble { get; } = new ParamDoubleCollection();
        public ParamStringCollection ParamsString { get; } = new ParamStringCollection();
        public ParamBoolCollection ParamsBool { get; } = new ParamBoolCollection();
        public ParamAlignmentCollection ParamsAlignment { get; } = new ParamAlignmentCollection();
        public ParamSurfaceCollection ParamsSurface { get; } = new ParamSurfaceCollection();
        public ParamProfileCollection ParamsProfile { get; } = new ParamProfileCollection();
        public ParamOffsetTargetCollection ParamsOffsetTarget { get; } = new ParamOffsetTargetCollection();
        public PointCollection Points { get; } = new PointCollection();
        public LinkCollection Links { get; } = new LinkCollection();
        public ShapeCollection Shapes { get; } = new ShapeCollection();
        public CorridorMode Mode { get; set; } = CorridorMode.Design;
        public double CurrentStation { get; set; }
        public double CurrentOffset { get; set; }
        public double CurrentElevation { get; set; }
        public double CurrentSubassemblyOffset { get; set; }
        /// <summary>The baseline alignment of the corridor region (Null: a straight baseline along X).</summary>
        public ObjectId CurrentAlignmentId { get; set; }
        public List<CorridorMessage> Messages { get; } = new List<CorridorMessage>();

        public void RecordError(int number, string description, string source) => Record("Error", number, description, source);
        public void RecordWarning(int number, string description, string source) => Record("Warning", number, description, source);
        public void RecordMessage(string description, string source) => Record("Message", 0, description, source);
        void Record(string level, int number, string description, string source) =>
            Messages.Add(new CorridorMessage { Level = level, Number = number, Description = description, Source = source });

        /// <summary>Plan XY of a station and offset on an alignment (Null: x = station, y = -offset).</summary>
        void SoeToXyz(ObjectId alignmentId, double station, double offset, double elevation, out double x, out double y, out double z)
        {
            z = elevation;
            if (alignmentId.IsNull) { x = station; y = -offset; return; }
            double e = 0, n = 0;
            ((Alignment)alignmentId.GetObject(OpenMode.ForRead)).PointLocation(station, offset, ref e, ref n);
            x = e; y = n;
        }

        /// <summary>Elevation of a surface at a station and offset of the alignment; NaN outside the surface.</summary>
        double SurfaceElevationAt(ObjectId surfaceId, ObjectId alignmentId, double station, double offset)
        {
            SoeToXyz(alignmentId, station, offset, 0, out var x, out var y, out _);
            var s = (Surface)surfaceId.GetObject(OpenMode.ForRead);
            try { return s.FindElevationAtXY(x, y); }
            catch (System.Exception) { return double.NaN; }
        }

        /// <summary>Follows the grade <paramref name="slope"/> (rise per run) from <paramref name="origin"/> away from
        /// the alignment to the right (lookRight) or left, across the alignment at the origin's station, to where it
        /// meets the surface. Nothing when it does not meet it within 1000 units.</summary>
        public IPoint IntersectSurface(ObjectId surfaceId, ObjectId alignmentId, IPoint origin, bool lookRight, double slope)
        {
            if (surfaceId.IsNull || origin == null) return null;
            double dir = lookRight ? 1 : -1, step = 0.05;
            Func<double, double> gap = d => origin.Elevation + slope * d - SurfaceElevationAt(surfaceId, alignmentId, origin.Station, origin.Offset + dir * d);
            double d0 = 1e-9, g0 = gap(d0);
            if (double.IsNaN(g0)) return null;
            if (g0 == 0) return new PointInMem { Station = origin.Station, Offset = origin.Offset, Elevation = origin.Elevation };
            for (double d1 = step; d1 <= 1000; d1 += step)
            {
                double g1 = gap(d1);
                if (double.IsNaN(g1)) return null;
                if (Math.Sign(g1) != Math.Sign(g0))
                {
                    for (int i = 0; i < 60; i++)
                    {
                        double m = (d0 + d1) / 2, gm = gap(m);
                        if (Math.Sign(gm) == Math.Sign(g0)) d0 = m; else d1 = m;
                    }
                    double d = (d0 + d1) / 2;
                    return new PointInMem { Station = origin.Station, Offset = origin.Offset + dir * d, Elevation = origin.Elevation + slope * d };
                }
                d0 = d1; g0 = g1;
            }
            return null;
        }
    }
}

namespace Autodesk.Civil.DatabaseServices
{
    /// <summary>A point of a cross section: station, offset from the baseline, elevation.</summary>
    public interface IPoint
    {
        double Station { get; set; }
        double Offset { get; set; }
        double Elevation { get; set; }
    }
    public class PointInMem : IPoint
    {
        public double Station { get; set; }
        public double Offset { get; set; }
        public double Elevation { get; set; }
    }

    /// <summary>The codes of a point, link or shape.</summary>
    public class CodeCollection : IEnumerable<string>
    {
        readonly List<string> items = new List<string>();
        public void Add(string code) { if (!string.IsNullOrEmpty(code)) items.Add(code); }
        public int Count => items.Count;
        public string this[int i] => items[i];
        public IEnumerator<string> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
        public override string ToString() => string.Join(",", items);
    }

    /// <summary>A point the subassembly added: offset and elevation from its attachment point.</summary>
    public class Point : IPoint
    {
        public int Index { get; internal set; }
        public double Station { get; set; }
        public double Offset { get; set; }
        public double Elevation { get; set; }
        public CodeCollection Codes { get; } = new CodeCollection();
    }
    public class Link
    {
        public int Index { get; internal set; }
        public Point[] Points { get; internal set; }
        public CodeCollection Codes { get; } = new CodeCollection();
    }
    public class Shape
    {
        public int Index { get; internal set; }
        public Link[] Links { get; internal set; }
        public CodeCollection Codes { get; } = new CodeCollection();
    }

    public class PointCollection : IEnumerable<Point>
    {
        readonly List<Point> items = new List<Point>();
        public Point Add(double offset, double elevation, string code)
        {
            var p = new Point { Index = items.Count, Offset = offset, Elevation = elevation };
            p.Codes.Add(code);
            items.Add(p);
            return p;
        }
        public Point Add(double offset, double elevation) => Add(offset, elevation, "");
        public int Count => items.Count;
        public Point this[int i] => items[i];
        public IEnumerator<Point> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
    }
    public class LinkCollection : IEnumerable<Link>
    {
        readonly List<Link> items = new List<Link>();
        public Link Add(Point[] points, string code)
        {
            if (points == null || points.Any(p => p == null)) throw new ArgumentNullException(nameof(points), "A link needs its points.");
            var l = new Link { Index = items.Count, Points = (Point[])points.Clone() };
            l.Codes.Add(code);
            items.Add(l);
            return l;
        }
        public Link Add(Point[] points) => Add(points, "");
        public int Count => items.Count;
        public Link this[int i] => items[i];
        public IEnumerator<Link> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
    }
    public class ShapeCollection : IEnumerable<Shape>
    {
        readonly List<Shape> items = new List<Shape>();
        public Shape Add(Link[] links, string code)
        {
            if (links == null || links.Any(l => l == null)) throw new ArgumentNullException(nameof(links), "A shape needs its links.");
            var s = new Shape { Index = items.Count, Links = (Link[])links.Clone() };
            s.Codes.Add(code);
            items.Add(s);
            return s;
        }
        public int Count => items.Count;
        public Shape this[int i] => items[i];
        public IEnumerator<Shape> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
    }
}

namespace Autodesk.Civil.ApplicationServices
{
    public partial class CivilDocument
    {
        /// <summary>The corridor state of the subassembly the host is calling now.</summary>
        public Autodesk.Civil.Runtime.CorridorState CorridorState { get; set; }
    }
}
