// Stand-in for the geometry library: Sphere.
using System;
using System.Collections.Generic;
namespace Rhino.Geometry
{
    [Serializable]
    public partial struct Sphere
    {
        Plane m_plane; double m_radius;
        public Sphere(Point3d center, double radius) { m_plane = Plane.WorldXY; m_plane.Origin = center; m_radius = radius; }
        public Sphere(Plane equatorialPlane, double radius) { m_plane = equatorialPlane; m_radius = radius; }
        public static Sphere Unset => new Sphere(Plane.Unset, RhinoMath.UnsetValue);
        public bool IsValid => m_plane.IsValid && RhinoMath.IsValidDouble(m_radius) && m_radius > 0;
        public Point3d Center { get => m_plane.Origin; set => m_plane.Origin = value; }
        public double Radius { get => m_radius; set => m_radius = value; }
        public BoundingBox BoundingBox { get { var r = new Vector3d(m_radius, m_radius, m_radius); return new BoundingBox(Center - r, Center + r); } }
        public Point3d PointAt(double longitudeRadians, double latitudeRadians)
            => m_plane.PointAt(m_radius * Math.Cos(latitudeRadians) * Math.Cos(longitudeRadians), m_radius * Math.Cos(latitudeRadians) * Math.Sin(longitudeRadians), m_radius * Math.Sin(latitudeRadians));
        public Vector3d NormalAt(double longitudeRadians, double latitudeRadians) { var v = PointAt(longitudeRadians, latitudeRadians) - Center; v.Unitize(); return v; }
        public Point3d ClosestPoint(Point3d testPoint)
        {
            var v = testPoint - Center; if (!v.Unitize()) return Center + m_plane.ZAxis * m_radius;
            return Center + v * m_radius;
        }
        public bool Transform(Transform xform)
        {
            var px = Center + m_plane.XAxis * m_radius; var p = m_plane;
            if (!p.Transform(xform)) return false; px.Transform(xform);
            m_radius = p.Origin.DistanceTo(px); m_plane = p; return true;
        }
        public bool Translate(Vector3d delta) => m_plane.Translate(delta);
        /// <summary>Least squares: |p|^2 = 2 c.p + (r^2 - |c|^2). Points in one plane give the smallest
        /// sphere through their circle, centred in that plane; points on a line give Unset.</summary>
        public static Sphere FitSphereToPoints(IEnumerable<Point3d> points)
        {
            var pts = new List<Point3d>(points);
            if (pts.Count < 3) return Unset;
            var x = Solve(pts.ConvertAll(p => new[] { 2 * p.X, 2 * p.Y, 2 * p.Z, 1.0, p.X * p.X + p.Y * p.Y + p.Z * p.Z }));
            if (x != null) return Make(new Point3d(x[0], x[1], x[2]), x[3] + x[0] * x[0] + x[1] * x[1] + x[2] * x[2]);
            if (Plane.FitPlaneToPoints(pts, out Plane plane) != PlaneFitResult.Success) return Unset;
            var uv = pts.ConvertAll(p => { plane.ClosestParameter(p, out double u, out double v); return new[] { 2 * u, 2 * v, 1.0, u * u + v * v }; });
            x = Solve(uv);
            return x == null ? Unset : Make(plane.PointAt(x[0], x[1]), x[2] + x[0] * x[0] + x[1] * x[1]);
        }

        static Sphere Make(Point3d center, double r2) => r2 > 0 ? new Sphere(center, Math.Sqrt(r2)) : Unset;

        /// <summary>Solves the normal equations of rows [a.., rhs]; null when they are singular.</summary>
        static double[] Solve(List<double[]> rows)
        {
            int m = rows[0].Length - 1;
            var n = new double[m, m + 1];
            foreach (var row in rows)
                for (int i = 0; i < m; i++) for (int j = 0; j <= m; j++) n[i, j] += row[i] * row[j];
            double scale = 0; for (int i = 0; i < m; i++) scale = Math.Max(scale, Math.Abs(n[i, i]));
            for (int c = 0; c < m; c++)
            {
                int piv = c; for (int r = c + 1; r < m; r++) if (Math.Abs(n[r, c]) > Math.Abs(n[piv, c])) piv = r;
                if (Math.Abs(n[piv, c]) <= 1e-12 * scale) return null;
                for (int j = 0; j <= m; j++) { double t = n[c, j]; n[c, j] = n[piv, j]; n[piv, j] = t; }
                for (int r = 0; r < m; r++) if (r != c) { double f = n[r, c] / n[c, c]; for (int j = 0; j <= m; j++) n[r, j] -= f * n[c, j]; }
            }
            var x = new double[m];
            for (int i = 0; i < m; i++) x[i] = n[i, m] / n[i, i];
            return x;
        }
    }
}
