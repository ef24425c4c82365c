/*
 * Provides extension-method forms of GeomUtil's AngleTo and Polar formulas, so they can be called
 * directly on a Point3d.
 */
using Autodesk.AutoCAD.Geometry;

using System;

namespace Legacy.Autocad.Lib
{
    public static class Point3dExtention
    {
        /// <summary>
        /// Returns the XY direction from p to other in [0, 2π). When both offsets are within the
        /// global tolerance of zero, the result is 0.
        /// </summary>
        public static double AngleTo(this Point3d p, Point3d other)
        {
            var dX = other.X - p.X;
            var dY = other.Y - p.Y;

            if (GeomUtil.IsEqualAngle(dX, 0, false, Tolerance.Global) && GeomUtil.IsEqualAngle(dY, 0, false, Tolerance.Global))
            {
                return 0;
            }

            var angle = Math.Atan2(dY, dX);
            if (angle < 0.0) { angle += Math.PI * 2; }
            return angle;
        }

        /// <summary>
        /// The XY angle alone sets the Y offset, and the XZ angle divides cos(aAngleXY)·aDistance
        /// between X and Z.
        /// </summary>
        public static Point3d Polar(this Point3d aFromPoint, double aDistance, double aAngleXY, double aAngleXZ)
        {
            return new Point3d(
                x: aFromPoint.X + aDistance * Math.Cos(aAngleXZ) * Math.Cos(aAngleXY),
                y: aFromPoint.Y + aDistance * Math.Sin(aAngleXY),
                z: aFromPoint.Z + aDistance * Math.Sin(aAngleXZ) * Math.Cos(aAngleXY));
        }

        /// <summary>
        /// The offset lies in the XY plane only, so Z is kept from aFromPoint.
        /// </summary>
        public static Point3d Polar(this Point3d aFromPoint, double aDistance, double aAngle)
        {
            return new Point3d
            (
                aFromPoint.X + aDistance * Math.Cos(aAngle),
                aFromPoint.Y + aDistance * Math.Sin(aAngle),
                aFromPoint.Z
            );
        }
    }
}
