// Stand-in for the geometry library's sun: the direction towards the sun from a place and time.
using System;
using Rhino.Geometry;

namespace Rhino.Render
{
    public partial class Sun
    {
        /// <summary>
        /// Unit vector towards the sun, X east, Y north, Z up, from the low-precision solar
        /// coordinates (about 0.01 degree). A time of unspecified kind is taken as UTC.
        /// </summary>
        public static Vector3d SunDirection(double latitude, double longitude, DateTime when)
        {
            const double r = Math.PI / 180;
            if (when.Kind == DateTimeKind.Local) when = when.ToUniversalTime();
            double d = (when - new DateTime(2000, 1, 1, 12, 0, 0)).TotalDays;
            double g = (357.529 + 0.98560028 * d) * r;
            double q = 280.459 + 0.98564736 * d;
            double lambda = (q + 1.915 * Math.Sin(g) + 0.020 * Math.Sin(2 * g)) * r;
            double e = (23.439 - 0.00000036 * d) * r;
            double ra = Math.Atan2(Math.Cos(e) * Math.Sin(lambda), Math.Cos(lambda));
            double dec = Math.Asin(Math.Sin(e) * Math.Sin(lambda));
            double gmst = 18.697374558 + 24.06570982441908 * d;
            double h = (gmst * 15 + longitude) * r - ra;
            double phi = latitude * r;
            double alt = Math.Asin(Math.Sin(phi) * Math.Sin(dec) + Math.Cos(phi) * Math.Cos(dec) * Math.Cos(h));
            double az = Math.Atan2(-Math.Sin(h), Math.Tan(dec) * Math.Cos(phi) - Math.Sin(phi) * Math.Cos(h));
            return new Vector3d(Math.Cos(alt) * Math.Sin(az), Math.Cos(alt) * Math.Cos(az), Math.Sin(alt));
        }
    }
}
