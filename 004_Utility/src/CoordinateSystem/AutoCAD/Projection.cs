using System;
using System.Text.RegularExpressions;
using Utility.CMath;

namespace CoordinateSystem.AutoCAD
{
    /// <summary>
    /// Transforms points from the geographic systems named by Map codes ("LL-JGD2K", "LL-JPNGSI-Grid",
    /// X = longitude, Y = latitude in degrees) to a geographic system or to the Japanese plane
    /// rectangular zones I to XIX ("JGD2K-02-7P" is zone II on JGD2000; X = easting, Y = northing in
    /// metres). Zones are Gauss-Krüger on the datum's ellipsoid with scale 0.9999 at the zone origin.
    /// JGD2000 and JGD2011 share GRS80 and are taken as one frame; the old Tokyo datum (JPNGSI,
    /// TOKYO) is on Bessel 1841 and is shifted to JGD2000 by the three geocentric parameters
    /// (-146.414, 507.337, 680.507) m.
    /// </summary>
    public class Projection : IProjection
    {
        private string _workSpaceCSCode;
        private string _srcCSCode;
        private string _destCSCode;

        /// <summary>The coordinate system of the current Map workspace (the drawing's).</summary>
        public string WorkSpaceCSCode
        {
            get { return _workSpaceCSCode ?? Autodesk.Gis.Map.HostMapApplicationServices.Application.ActiveProject.Projection; }
            set { _workSpaceCSCode = value; }
        }

        public string SrcCSCode
        {
            get { return _srcCSCode; }
            set { Parse(value); _srcCSCode = value; }
        }

        public string DestCSCode
        {
            get { return _destCSCode; }
            set { Parse(value); _destCSCode = value; }
        }

        string IProjection.get_WorkSpaceCSCode() { return WorkSpaceCSCode; }
        string IProjection.get_DestCSCode() { return DestCSCode; }
        string IProjection.get_SrcCSCode() { return SrcCSCode; }
        void IProjection.set_WorkSpaceCSCode(string cscode) { WorkSpaceCSCode = cscode; }
        void IProjection.set_DestCSCode(string cscode) { DestCSCode = cscode; }
        void IProjection.set_SrcCSCode(string cscode) { SrcCSCode = cscode; }

        public Vector3D TransformsPointToDest(Vector3D src)
        {
            CS from = Parse(_srcCSCode);
            CS to = Parse(_destCSCode);
            double lon = src.X, lat = src.Y;
            if (from.Tokyo != to.Tokyo) ShiftDatum(from.Tokyo, ref lat, ref lon);
            if (to.Zone == 0) return new Vector3D(lon, lat, src.Z);
            double e, n;
            GeographicToPlane(to, lat, lon, out e, out n);
            return new Vector3D(e, n, src.Z);
        }

        // ---- coordinate system codes ----

        private struct CS
        {
            public bool Tokyo;      // old Tokyo datum (Bessel) instead of JGD2000/2011 (GRS80)
            public int Zone;        // 0 geographic, 1..19 plane rectangular zone
        }

        private static readonly Regex Code = new Regex(
            @"^(?<ll>LL-)?(?<datum>JGD2K|JGD2000|JGD2011|JGD|JPNGSI|TOKYO)(-?(?<zone>\d{1,2}))?(-[A-Z0-9]+)*$",
            RegexOptions.IgnoreCase);

        private static CS Parse(string code)
        {
            Match m = Code.Match((code ?? "").Trim());
            if (!m.Success) throw new ProjectionException("Unknown coordinate system code: " + code);
            CS cs = new CS();
            string datum = m.Groups["datum"].Value.ToUpperInvariant();
            cs.Tokyo = datum == "JPNGSI" || datum == "TOKYO";
            if (m.Groups["ll"].Success) return cs;
            if (!m.Groups["zone"].Success) throw new ProjectionException("No zone in coordinate system code: " + code);
            cs.Zone = int.Parse(m.Groups["zone"].Value);
            if (cs.Zone < 1 || cs.Zone > 19) throw new ProjectionException("No plane rectangular zone " + cs.Zone + ": " + code);
            return cs;
        }

        /// <summary>Origins of zones I to XIX (latitude, longitude in degrees and minutes).</summary>
        private static readonly double[,] Origins =
        {
            { 33, 0, 129, 30 }, { 33, 0, 131, 0 }, { 36, 0, 132, 10 }, { 33, 0, 133, 30 }, { 36, 0, 134, 20 },
            { 36, 0, 136, 0 }, { 36, 0, 137, 10 }, { 36, 0, 138, 30 }, { 36, 0, 139, 50 }, { 40, 0, 140, 50 },
            { 44, 0, 140, 15 }, { 44, 0, 142, 15 }, { 44, 0, 144, 15 }, { 26, 0, 142, 0 }, { 26, 0, 127, 30 },
            { 26, 0, 124, 0 }, { 26, 0, 131, 0 }, { 20, 0, 136, 0 }, { 26, 0, 154, 0 },
        };

        private const double M0 = 0.9999;
        private const double Deg = Math.PI / 180.0;

        private static void Ellipsoid(bool tokyo, out double a, out double f)
        {
            if (tokyo) { a = 6377397.155; f = 1 / 299.152813; }
            else { a = 6378137.0; f = 1 / 298.257222101; }
        }

        // ---- Gauss-Krüger (Krüger's series in n to the fifth order) ----

        private static double[] Alpha(double n)
        {
            double n2 = n * n, n3 = n2 * n, n4 = n3 * n, n5 = n4 * n;
            return new double[]
            {
                0,
                n / 2 - 2 * n2 / 3 + 5 * n3 / 16 + 41 * n4 / 180 - 127 * n5 / 288,
                13 * n2 / 48 - 3 * n3 / 5 + 557 * n4 / 1440 + 281 * n5 / 630,
                61 * n3 / 240 - 103 * n4 / 140 + 15061 * n5 / 26880,
                49561 * n4 / 161280 - 179 * n5 / 168,
                34729 * n5 / 80640,
            };
        }

        /// <summary>Scaled rectifying radius: the meridian's length per radian of ξ, times m0.</summary>
        private static double Abar(double a, double n)
        {
            return M0 * a / (1 + n) * (1 + n * n / 4 + n * n * n * n / 64);
        }

        /// <summary>ξ' and η' of a point: its conformal latitude turned about the zone's meridian.</summary>
        private static void XiEta(double lat, double dlon, double e, out double xi, out double eta)
        {
            double s = Math.Sin(lat);
            double t = Math.Sinh(Atanh(s) - e * Atanh(e * s));
            double tb = Math.Sqrt(1 + t * t);
            xi = Math.Atan2(t, Math.Cos(dlon));
            eta = Atanh(Math.Sin(dlon) / tb);
        }

        private static void GeographicToPlane(CS cs, double latDeg, double lonDeg, out double east, out double north)
        {
            double a, f;
            Ellipsoid(cs.Tokyo, out a, out f);
            double n = f / (2 - f);
            double e = 2 * Math.Sqrt(n) / (1 + n);
            double lat0 = (Origins[cs.Zone - 1, 0] + Origins[cs.Zone - 1, 1] / 60) * Deg;
            double lon0 = (Origins[cs.Zone - 1, 2] + Origins[cs.Zone - 1, 3] / 60) * Deg;
            double[] al = Alpha(n);
            double ab = Abar(a, n);

            double xi0, eta0;
            XiEta(lat0, 0, e, out xi0, out eta0);
            double s0 = xi0;
            for (int j = 1; j <= 5; j++) s0 += al[j] * Math.Sin(2 * j * xi0);
            s0 *= ab;

            double xi, eta;
            XiEta(latDeg * Deg, lonDeg * Deg - lon0, e, out xi, out eta);
            double x = xi, y = eta;
            for (int j = 1; j <= 5; j++)
            {
                x += al[j] * Math.Sin(2 * j * xi) * Math.Cosh(2 * j * eta);
                y += al[j] * Math.Cos(2 * j * xi) * Math.Sinh(2 * j * eta);
            }
            north = ab * x - s0;
            east = ab * y;
        }

        // ---- datum shift Tokyo <-> JGD2000 through geocentric coordinates ----

        private static readonly double[] TokyoToJgd = { -146.414, 507.337, 680.507 };

        private static void ShiftDatum(bool fromTokyo, ref double latDeg, ref double lonDeg)
        {
            double a1, f1, a2, f2;
            Ellipsoid(fromTokyo, out a1, out f1);
            Ellipsoid(!fromTokyo, out a2, out f2);
            double sign = fromTokyo ? 1 : -1;
            double x, y, z;
            ToGeocentric(a1, f1, latDeg * Deg, lonDeg * Deg, 0, out x, out y, out z);
            x += sign * TokyoToJgd[0];
            y += sign * TokyoToJgd[1];
            z += sign * TokyoToJgd[2];
            double lat, lon;
            FromGeocentric(a2, f2, x, y, z, out lat, out lon);
            latDeg = lat / Deg;
            lonDeg = lon / Deg;
        }

        private static void ToGeocentric(double a, double f, double lat, double lon, double h, out double x, out double y, out double z)
        {
            double e2 = f * (2 - f);
            double nu = a / Math.Sqrt(1 - e2 * Math.Sin(lat) * Math.Sin(lat));
            x = (nu + h) * Math.Cos(lat) * Math.Cos(lon);
            y = (nu + h) * Math.Cos(lat) * Math.Sin(lon);
            z = (nu * (1 - e2) + h) * Math.Sin(lat);
        }

        private static void FromGeocentric(double a, double f, double x, double y, double z, out double lat, out double lon)
        {
            double e2 = f * (2 - f);
            double p = Math.Sqrt(x * x + y * y);
            lon = Math.Atan2(y, x);
            lat = Math.Atan2(z, p * (1 - e2));
            for (int i = 0; i < 10; i++)
            {
                double nu = a / Math.Sqrt(1 - e2 * Math.Sin(lat) * Math.Sin(lat));
                lat = Math.Atan2(z + e2 * nu * Math.Sin(lat), p);
            }
        }

        private static double Atanh(double x)
        {
            return 0.5 * Math.Log((1 + x) / (1 - x));
        }
    }
}
