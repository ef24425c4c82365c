/*
 * Builds the row objects of the alignment tables: centreline midpoints, horizontal intersection
 * points, profile elevations and superelevation slopes. Each class fills its public fields once in
 * its constructor. The overloads that take a previous row run the basic constructor first, then
 * derive lengths and directions from that neighbour, so rows are meant to be built in sequence.
 * FormatStation gives the station label, while accumStation keeps the raw number for arithmetic.
 */
using System;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil;
using Autodesk.Civil.DatabaseServices;

namespace AlignmentCalc
{

    /// <summary>
    /// pointX holds the northing and pointY the easting.
    /// </summary>
    internal class MidPoint : EachPoint
    {
        public string station;
        public double accumStation;
        public double pointX;
        public double pointY;
        public double? elevation;
        public double direction;
        public double? length;
        public double? chordDirection;
        public double? chordLength;

        private double rawDirection;

        /// <summary>
        /// The sta property holds the cumulative distance. The angle property is treated as
        /// radians, turned into degrees, then passed through ConvertAngleUnit.
        /// </summary>
        public MidPoint(CogoPoint cgPoint, UDPString udpSta, UDPDouble udpAngle)
        {
            station = cgPoint.PointName;
            accumStation = Convert.ToDouble(cgPoint.GetUDPValue(udpSta));
            pointX = cgPoint.Northing;
            pointY = cgPoint.Easting;
            elevation = cgPoint.Elevation;
            direction = ConvertAngleUnit(cgPoint.GetUDPValue(udpAngle) * 180 / Math.PI);
        }

        /// <summary>
        /// length is the station difference along the alignment, e.g. 120 - 100 = 20. The chord
        /// values come from the straight line between the two coordinate pairs.
        /// </summary>
        public MidPoint(CogoPoint cgPoint, UDPString udpSta, UDPDouble udpAngle, MidPoint midPointBefore) : this(cgPoint, udpSta, udpAngle)
        {
            length = Convert.ToDouble(cgPoint.GetUDPValue(udpSta)) - midPointBefore.accumStation;
            chordDirection = CalculateDirection(midPointBefore.pointY, midPointBefore.pointX, pointY, pointX);
            chordLength = CalculateLength(midPointBefore.pointY, midPointBefore.pointX, pointY, pointX);
        }

        /// <summary>
        /// Samples the alignment at zero offset. PointLocation writes the easting into pointY, the
        /// northing into pointX and the bearing in radians into rawDirection.
        /// </summary>
        public MidPoint(Alignment align, Profile prof, double station, double stationIndexIncrement, StationEquationCollection stationEquationCol)
        {
            align.PointLocation(station, 0, 0, ref pointY, ref pointX, ref rawDirection);
            this.station = FormatStation(station, stationIndexIncrement, stationEquationCol);
            accumStation = station;
            // A profile lookup that throws leaves elevation null rather than failing the whole
            // row.
            try
            {
                elevation = prof.ElevationAt(station);
            }
            catch { elevation = null; }
            direction = rawDirection * 180 / Math.PI;
        }

        public MidPoint(Alignment align, Profile prof, double station, double stationIndexIncrement, StationEquationCollection stationEquationCol, MidPoint midPointBefore) : this(align, prof, station, stationIndexIncrement, stationEquationCol)
        {
            length = station - midPointBefore.accumStation;
            chordDirection = CalculateDirection(midPointBefore.pointY, midPointBefore.pointX, pointY, pointX);
            chordLength = CalculateLength(midPointBefore.pointY, midPointBefore.pointX, pointY, pointX);
        }

    }

    internal class IntersectPoint : EachPoint
    {
        public string name;
        public double pointX;
        public double pointY;
        public double? length;
        public double? direction;
        public double? delta;

        public IntersectPoint(Station station, int index)
        {
            // PI stations become IP-index; other stations are BP at index 0 and EP otherwise, e.g.
            // a PI at index 3 gives IP-3.
            name =
                station.GeometryStationType == AlignmentGeometryPointStationType.PI ? $"IP-{index}" :
                index == 0 ? "BP" : "EP";
            pointX = station.Location.Y;
            pointY = station.Location.X;
        }

        public IntersectPoint(Station station, int index, IntersectPoint intersectPointBefore) : this(station, index)
        {
            double pointXBefore = intersectPointBefore.pointX;
            double pointYBefore = intersectPointBefore.pointY;
            double? directionBefore = intersectPointBefore.direction;

            direction = CalculateDirection(pointYBefore, pointXBefore, pointY, pointX);
            length = CalculateLength(pointYBefore, pointXBefore, pointY, pointX);

            // delta is the deflection between the incoming and outgoing legs, and it is set only
            // from the third point on. Values over 180 are folded, e.g. legs at 350 and 10 give
            // 340, then 360 - 340 = 20.
            if (directionBefore != null) delta = Math.Abs((direction - directionBefore) ?? 0.0);
            if (delta > 180) delta = 360 - delta;
        }
    }

    internal class Elevation : EachPoint
    {
        public string station;
        public double accumStation;
        public double elevationCircular;
        public double elevationTangent;
        public double elevationDelta;
        public double? curveLength;

        /// <summary>
        /// curveLength is set only when the station exactly equals a PVI station, and it stays null
        /// if that PVI has no vertical curve.
        /// </summary>
        public Elevation(Profile prof, double station, double stationIndexIncrement, StationEquationCollection stationEquationCol)
        {
            this.station = FormatStation(station, stationIndexIncrement, stationEquationCol);
            accumStation = station;
            elevationCircular = prof.ElevationAt(station);
            elevationTangent = CalculateElevationTangent(prof, station);
            elevationDelta = elevationCircular - elevationTangent;

            if (!prof.PVIs.Select(item => item.Station).Contains(station)) return;
            curveLength = prof.PVIs.First(item => item.Station == station).VerticalCurve?.Length;
        }

        private double CalculateElevationTangent(Profile prof, double station)
        {
            // Projects the grade out of the last PVI at or before the station, skipping the PVI at
            // the ending station. For example, elevation 10 and GradeOut 0.02 at station 100 give
            // 10 + 0.02 × 50 = 11 at station 150.
            var pviBefore = prof.PVIs.Where(item => item.Station != prof.EndingStation).Last(item => item.Station <= station);
            return pviBefore.Elevation + pviBefore.GradeOut * (station - pviBefore.Station);
        }
    }

    internal class Superelevation : EachPoint
    {
        public string station;
        public double accumStation;
        public double superelevationLeft;
        public double superelevationRight;

        public Superelevation(Alignment align, double station, double stationIndexIncrement, StationEquationCollection stationEquationCol)
        {
            this.station = FormatStation(station, stationIndexIncrement, stationEquationCol);
            accumStation = station;
            superelevationLeft = CalculateSuperelevationSlope(align, station, SuperelevationCrossSegmentType.SuperLeft);
            superelevationRight = CalculateSuperelevationSlope(align, station, SuperelevationCrossSegmentType.SuperRight);
        }

        /// <summary>
        /// Interpolates linearly between the surrounding critical stations and scales by 100 to
        /// give percent, e.g. -0.02 at 100 and 0.02 at 140 give 0 at 120. It relies on the
        /// flattened critical stations being in ascending station order.
        /// </summary>
        public double CalculateSuperelevationSlope(Alignment align, double station, SuperelevationCrossSegmentType type)
        {
            double ratePercent = 100;
            var criticalStations = align.SuperelevationCurves.SelectMany(curve => curve.CriticalStations);

            try
            {
                // Before the first critical station, Last throws and the outer catch uses the
                // first slope. Past the last one, First throws and the inner catch uses the last
                // slope.
                var sceBefore = criticalStations.Last(item => item.Station <= station);
                try
                {
                    var sceAfter = criticalStations.First(item => item.Station > station);
                    return (sceBefore.GetSlope(type) + (sceAfter.GetSlope(type) - sceBefore.GetSlope(type)) / (sceAfter.Station - sceBefore.Station) * (station - sceBefore.Station)) * ratePercent;
                }
                catch { return criticalStations.Last().GetSlope(type) * ratePercent; }
            }
            catch { return criticalStations.First().GetSlope(type) * ratePercent; }
        }
    }

}
