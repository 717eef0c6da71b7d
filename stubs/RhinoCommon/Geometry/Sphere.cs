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
        public static Sphere FitSphereToPoints(IEnumerable<Point3d> points)
        {
            // linear least squares: |p|^2 = 2 c.p + (r^2 - |c|^2), solved through normal equations
            var n = new double[4, 5]; int count = 0;
            foreach (var p in points)
            {
                var row = new[] { 2 * p.X, 2 * p.Y, 2 * p.Z, 1.0 }; double rhs = p.X * p.X + p.Y * p.Y + p.Z * p.Z;
                for (int i = 0; i < 4; i++) { for (int j = 0; j < 4; j++) n[i, j] += row[i] * row[j]; n[i, 4] += row[i] * rhs; }
                count++;
            }
            if (count < 4) return Unset;
            for (int c = 0; c < 4; c++)
            {
                int piv = c; for (int r = c + 1; r < 4; r++) if (Math.Abs(n[r, c]) > Math.Abs(n[piv, c])) piv = r;
                if (Math.Abs(n[piv, c]) < 1e-14) return Unset;
                for (int j = 0; j < 5; j++) { double t = n[c, j]; n[c, j] = n[piv, j]; n[piv, j] = t; }
                for (int r = 0; r < 4; r++) if (r != c) { double f = n[r, c] / n[c, c]; for (int j = 0; j < 5; j++) n[r, j] -= f * n[c, j]; }
            }
            var center = new Point3d(n[0, 4] / n[0, 0], n[1, 4] / n[1, 1], n[2, 4] / n[2, 2]);
            double k = n[3, 4] / n[3, 3], r2 = k + center.X * center.X + center.Y * center.Y + center.Z * center.Z;
            return r2 > 0 ? new Sphere(center, Math.Sqrt(r2)) : Unset;
        }
    }
}
