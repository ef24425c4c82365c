/*
 * Provides 2D and 3D polar point construction, degree and radian conversion, angle comparison
 * within a tolerance, and an orientation test for three points. AngleTo uses the non-periodic form
 * of IsEqualAngle to treat near-zero coordinate offsets as a zero-length direction.
 */
using Autodesk.AutoCAD.Geometry;

using System;
using System.Windows;

namespace Legacy.Autocad.Lib
{
    public class GeomUtil
    {
        /// <summary>
        /// The Y offset depends only on aAngleXY, and the XZ angle splits the remaining
        /// cos(aAngleXY) share between X and Z. Example: distance 1, aAngleXY 0 and aAngleXZ π/2
        /// give an offset of about (0, 0, 1).
        /// </summary>
        public static Point3d Polar(Point3d aFromPoint, double aDistance, double aAngleXY, double aAngleXZ)
        {
            return new Point3d(
                x: aFromPoint.X + aDistance * Math.Cos(aAngleXZ) * Math.Cos(aAngleXY),
                y: aFromPoint.Y + aDistance * Math.Sin(aAngleXY),
                z: aFromPoint.Z + aDistance * Math.Sin(aAngleXZ) * Math.Cos(aAngleXY)
            );
        }

        /// <summary>
        /// Moves in the XY plane only and keeps Z from aFromPoint.
        /// </summary>
        public static Point3d Polar(Point3d aFromPoint, double aDistance, double aAngle)
        {
            return new Point3d
            (
                aFromPoint.X + aDistance * Math.Cos(aAngle),
                aFromPoint.Y + aDistance * Math.Sin(aAngle),
                aFromPoint.Z
            );
        }

        public static double ConvertDegreeToRadian(double aDegree)
        {
            return aDegree * Math.PI / 180.0;
        }

        public static double ConvertRadianToDegree(double aRadian)
        {
            return aRadian * 180.0 / Math.PI;
        }

        public static bool IsEqualAngle(double aAngle1, double aAngle2)
        {
            return IsEqualAngle(aAngle1, aAngle2, true, Tolerance.Global);
        }

        /// <summary>
        /// Compares the unit vectors of the two angles, whose distance is 2·sin(|Δ|/2). Periodic
        /// mode therefore treats 0 and 2π as equal. Non-periodic mode first rejects any raw
        /// difference of π or more, so 0 and 2π differ.
        /// </summary>
        public static bool IsEqualAngle(double aAngle1, double aAngle2, bool aPeriodic, Tolerance aTol)
        {
            if (!aPeriodic && Math.Abs(aAngle1 - aAngle2) >= Math.PI)
            {
                return false;
            }

            Vector v1 = new Vector(Math.Cos(aAngle1), Math.Sin(aAngle1));
            Vector v2 = new Vector(Math.Cos(aAngle2), Math.Sin(aAngle2));

            if ((v1 - v2).Length > aTol.EqualVector)
            { 
                return false;
            }

            return true;
        }

        public static double AngleTo(Point3d aFrom, Point3d aTo)
        {
            double dX = aTo.X - aFrom.X;
            double dY = aTo.Y - aFrom.Y;

            // The offsets are compared as non-periodic angles: cos and sin of dX and dY must match
            // those of 0 within tolerance, so zero offsets return 0.
            if (IsEqualAngle(dX, 0, false, Tolerance.Global) && IsEqualAngle(dY, 0, false, Tolerance.Global))
            {
                return 0;
            }

            // Atan2 returns a value in (-π, π], and the next line shifts negative results so the
            // angle lies in [0, 2π). For example, -π/2 becomes 3π/2.
            double vAngle = Math.Atan2(dY, dX);
            if (vAngle < 0.0) { vAngle += Math.PI * 2; }
            return vAngle;
        }

        /// <summary>
        /// Compares the cross products of p0→p1 and p0→p2. A left turn returns -1; for example,
        /// (0,0), (1,0), (0,1) gives 1 &gt; 0. A right turn returns 1.
        /// </summary>
        public static int IsCCW(Point3d p0, Point3d p1, Point3d p2)
        {
            var dx1 = p1.X - p0.X;
            var dy1 = p1.Y - p0.Y;

            var dx2 = p2.X - p0.X;
            var dy2 = p2.Y - p0.Y;

            if (dx1 * dy2 > dy1 * dx2)
            {
                return -1;
            }

            if (dx1 * dy2 < dy1 * dx2)
            {
                return 1;
            }

            // For collinear points, p2 lying on the opposite side of p0 from p1 returns 1. p2
            // lying beyond p1 returns -1. Otherwise the result is 0, which covers p2 between p0
            // and p1 or at p0.
            if (dx1 * dx2 < 0 || dy1 * dy2 < 0)
            {
                return 1;
            }

            if (dx1 * dx1 + dy1 * dy1 < dx2 * dx2 + dy2 * dy2)
            {
                return -1;
            }

            return 0;
        }
    }
}
