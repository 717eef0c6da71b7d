// Stand-in for the geometry library: circles fitted tangent to curves, solved by Newton from seed parameters.
using System;
namespace Rhino.Geometry
{
    public partial struct Circle
    {
        // tangent to A at its seed and to B near its seed: the centre lies on A's normal, as far from A(ta) as from B(tb)
        public static Circle TryFitCircleTT(Curve c1, Curve c2, double t1, double t2)
        {
            Point3d P = c1.PointAt(t1); var T = c1.TangentAt(t1);
            Point3d Centre(double tb, out double s, out Vector3d n)
            {
                var d = c2.PointAt(tb) - P; n = d - (d * T) * T; s = 0; if (!n.Unitize()) return Point3d.Unset;
                s = d * d / (2 * (d * n)); return P + n * s;
            }
            double F(double tb) { var c = Centre(tb, out double s, out _); return c.IsValid ? (c - c2.PointAt(tb)) * c2.TangentAt(tb) : double.NaN; }
            double a = t2, b = t2 + 1e-4 * c2.Domain.Length, fa = F(a), fb = F(b);
            for (int i = 0; i < 60 && Math.Abs(fb) > 1e-12 && fb != fa && !double.IsNaN(fb); i++)
            {
                double x = RhinoMath.Clamp(b - fb * (b - a) / (fb - fa), c2.Domain.Min, c2.Domain.Max); a = b; fa = fb; b = x; fb = F(b);
            }
            var cen = Centre(b, out double r, out Vector3d nn);
            if (double.IsNaN(fb) || Math.Abs(fb) > 1e-8 * Math.Max(1, Math.Abs(r)) || !cen.IsValid) return Unset;
            return new Circle(new Plane(cen, P - cen, T), Math.Abs(r));
        }

        // tangent to three curves: the circumcentre of the three tangent points is normal to each curve there
        public static Circle TryFitCircleTTT(Curve c1, Curve c2, Curve c3, double t1, double t2, double t3)
        {
            var cs = new[] { c1, c2, c3 }; var t = new[] { t1, t2, t3 };
            double[] F(double[] u)
            {
                var circle = new Circle(c1.PointAt(u[0]), c2.PointAt(u[1]), c3.PointAt(u[2])); var f = new double[3];
                for (int i = 0; i < 3; i++) f[i] = circle.IsValid ? (circle.Center - cs[i].PointAt(u[i])) * cs[i].TangentAt(u[i]) / circle.Radius : double.NaN;
                return f;
            }
            for (int it = 0; it < 60; it++)
            {
                var f = F(t); if (double.IsNaN(f[0])) return Unset;
                if (Math.Abs(f[0]) + Math.Abs(f[1]) + Math.Abs(f[2]) < 1e-12) break;
                var J = new double[3, 3];
                for (int j = 0; j < 3; j++)
                {
                    double h = 1e-7 * Math.Max(1, cs[j].Domain.Length); var u = (double[])t.Clone(); u[j] += h; var g = F(u);
                    for (int i = 0; i < 3; i++) J[i, j] = (g[i] - f[i]) / h;
                }
                double det = Det(J, null, -1); if (Math.Abs(det) < 1e-300) return Unset;
                for (int j = 0; j < 3; j++) t[j] = RhinoMath.Clamp(t[j] - Det(J, f, j) / det, cs[j].Domain.Min, cs[j].Domain.Max);
            }
            var e = F(t); if (double.IsNaN(e[0]) || Math.Abs(e[0]) + Math.Abs(e[1]) + Math.Abs(e[2]) > 1e-8) return Unset;
            return new Circle(c1.PointAt(t[0]), c2.PointAt(t[1]), c3.PointAt(t[2]));
        }
        // determinant of m, with column k replaced by v (Cramer's rule)
        static double Det(double[,] m, double[] v, int k)
        {
            double M(int i, int j) => j == k ? v[i] : m[i, j];
            return M(0, 0) * (M(1, 1) * M(2, 2) - M(1, 2) * M(2, 1)) - M(0, 1) * (M(1, 0) * M(2, 2) - M(1, 2) * M(2, 0)) + M(0, 2) * (M(1, 0) * M(2, 1) - M(1, 1) * M(2, 0));
        }
    }
}
