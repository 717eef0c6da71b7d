// Stand-in for the geometry library: Plane.
using System;
using System.Collections.Generic;
namespace Rhino.Geometry
{
    public enum PlaneFitResult { Failure = -1, Success = 0, Inconclusive = 1 }

    [Serializable]
    public partial struct Plane : IEquatable<Plane>
    {
        Point3d m_origin; Vector3d m_x, m_y, m_z;
        public Plane(Plane other) { this = other; }
        public Plane(Point3d origin, Vector3d normal)
        {
            m_origin = origin; m_z = normal; m_z.Unitize();
            m_x = Vector3d.Zero; m_x.PerpendicularTo(m_z); m_x.Unitize();
            m_y = Vector3d.CrossProduct(m_z, m_x); m_y.Unitize();
        }
        public Plane(Point3d origin, Vector3d xDirection, Vector3d yDirection)
        {
            m_origin = origin; m_x = xDirection; m_x.Unitize();
            m_y = yDirection - (yDirection * m_x) * m_x; m_y.Unitize();
            m_z = Vector3d.CrossProduct(m_x, m_y); m_z.Unitize();
        }
        public Plane(Point3d origin, Point3d xPoint, Point3d yPoint) : this(origin, xPoint - origin, yPoint - origin) { }
        public Plane(double a, double b, double c, double d)
        {
            var n = new Vector3d(a, b, c); double l2 = n * n;
            this = new Plane(l2 > 0 ? Point3d.Origin - n * (d / l2) : Point3d.Origin, n);
        }
        public static Plane WorldXY => new Plane { m_origin = Point3d.Origin, m_x = Vector3d.XAxis, m_y = Vector3d.YAxis, m_z = Vector3d.ZAxis };
        public static Plane WorldYZ => new Plane { m_origin = Point3d.Origin, m_x = Vector3d.YAxis, m_y = Vector3d.ZAxis, m_z = Vector3d.XAxis };
        public static Plane Unset => new Plane { m_origin = Point3d.Unset, m_x = Vector3d.Unset, m_y = Vector3d.Unset, m_z = Vector3d.Unset };
        public Point3d Origin { get => m_origin; set => m_origin = value; }
        public double OriginX { get => m_origin.X; set => m_origin.X = value; }
        public double OriginY { get => m_origin.Y; set => m_origin.Y = value; }
        public double OriginZ { get => m_origin.Z; set => m_origin.Z = value; }
        public Vector3d XAxis { get => m_x; set => m_x = value; }
        public Vector3d YAxis { get => m_y; set => m_y = value; }
        public Vector3d ZAxis { get => m_z; set => m_z = value; }
        public Vector3d Normal => m_z;
        public bool IsValid => m_origin.IsValid && m_x.IsValid && m_y.IsValid && m_z.IsValid && m_x.IsUnitVector && m_y.IsUnitVector && m_z.IsUnitVector
            && Math.Abs(m_x * m_y) <= RhinoMath.SqrtEpsilon && Math.Abs(m_y * m_z) <= RhinoMath.SqrtEpsilon && Math.Abs(m_z * m_x) <= RhinoMath.SqrtEpsilon;
        public Point3d PointAt(double u, double v) => m_origin + u * m_x + v * m_y;
        public Point3d PointAt(double u, double v, double w) => m_origin + u * m_x + v * m_y + w * m_z;
        public bool ClosestParameter(Point3d p, out double s, out double t)
        {
            var d = p - m_origin; s = d * m_x; t = d * m_y; return true;
        }
        public Point3d ClosestPoint(Point3d p) { ClosestParameter(p, out double s, out double t); return PointAt(s, t); }
        public double DistanceTo(Point3d p) => (p - m_origin) * m_z;
        public bool RemapToPlaneSpace(Point3d ptSample, out Point3d ptPlane)
        {
            var d = ptSample - m_origin; ptPlane = new Point3d(d * m_x, d * m_y, d * m_z); return true;
        }
        public void Flip() { var t = m_x; m_x = m_y; m_y = t; m_z = -m_z; }
        public bool Transform(Transform xf)
        {
            // map origin and axis tips, then rebuild an orthonormal frame
            Point3d o = m_origin, px = m_origin + m_x, py = m_origin + m_y;
            o.Transform(xf); px.Transform(xf); py.Transform(xf);
            var p = new Plane(o, px - o, py - o);
            if (!p.IsValid) return false;
            this = p; return true;
        }
        public bool Translate(Vector3d delta) { m_origin += delta; return true; }
        public bool Rotate(double angle, Vector3d axis) => Rotate(angle, axis, m_origin);
        public bool Rotate(double angle, Vector3d axis, Point3d centerOfRotation) => Transform(Geometry.Transform.Rotation(angle, axis, centerOfRotation));
        public static PlaneFitResult FitPlaneToPoints(IEnumerable<Point3d> points, out Plane plane) => FitPlaneToPoints(points, out plane, out double _);
        public static PlaneFitResult FitPlaneToPoints(IEnumerable<Point3d> points, out Plane plane, out double maximumDeviation)
        {
            // least squares plane: centroid, normal = axis of least scatter
            plane = Unset; maximumDeviation = 0;
            var pts = new List<Point3d>(points ?? new Point3d[0]);
            if (pts.Count < 2) return PlaneFitResult.Failure;
            Point3d c = Point3d.Origin; foreach (var p in pts) c += p; c /= pts.Count;
            PrincipalAxes(pts, c, out Vector3d[] axes, out double[] ev);
            if (ev[0] <= 0) return PlaneFitResult.Failure;
            plane = new Plane(c, axes[0], axes[1]);
            foreach (var p in pts) maximumDeviation = Math.Max(maximumDeviation, Math.Abs(plane.DistanceTo(p)));
            return ev[1] <= RhinoMath.SqrtEpsilon * ev[0] ? PlaneFitResult.Inconclusive : PlaneFitResult.Success;
        }
        // eigenvectors of the scatter matrix about c, sorted by decreasing eigenvalue (Jacobi rotations)
        internal static void PrincipalAxes(IList<Point3d> pts, Point3d c, out Vector3d[] axes, out double[] values)
        {
            var a = new double[3, 3];
            foreach (var p in pts)
            {
                var d = p - c;
                for (int i = 0; i < 3; i++) for (int j = 0; j < 3; j++) a[i, j] += d[i] * d[j];
            }
            var v = new double[3, 3] { { 1, 0, 0 }, { 0, 1, 0 }, { 0, 0, 1 } };
            for (int sweep = 0; sweep < 50; sweep++)
            {
                double off = Math.Abs(a[0, 1]) + Math.Abs(a[0, 2]) + Math.Abs(a[1, 2]);
                if (off < 1e-300) break;
                for (int p = 0; p < 2; p++) for (int q = p + 1; q < 3; q++)
                {
                    if (a[p, q] == 0) continue;
                    double th = 0.5 * Math.Atan2(2 * a[p, q], a[q, q] - a[p, p]), cs = Math.Cos(th), sn = Math.Sin(th);
                    for (int k = 0; k < 3; k++) { double akp = a[k, p], akq = a[k, q]; a[k, p] = cs * akp - sn * akq; a[k, q] = sn * akp + cs * akq; }
                    for (int k = 0; k < 3; k++) { double apk = a[p, k], aqk = a[q, k]; a[p, k] = cs * apk - sn * aqk; a[q, k] = sn * apk + cs * aqk; }
                    for (int k = 0; k < 3; k++) { double vkp = v[k, p], vkq = v[k, q]; v[k, p] = cs * vkp - sn * vkq; v[k, q] = sn * vkp + cs * vkq; }
                }
            }
            var idx = new[] { 0, 1, 2 };
            Array.Sort(idx, (i, j) => a[j, j].CompareTo(a[i, i]));
            axes = new Vector3d[3]; values = new double[3];
            for (int n = 0; n < 3; n++) { int i = idx[n]; axes[n] = new Vector3d(v[0, i], v[1, i], v[2, i]); values[n] = a[i, i]; }
            axes[2] = Vector3d.CrossProduct(axes[0], axes[1]);
        }
        public static bool operator ==(Plane a, Plane b) => a.m_origin == b.m_origin && a.m_x == b.m_x && a.m_y == b.m_y && a.m_z == b.m_z;
        public static bool operator !=(Plane a, Plane b) => !(a == b);
        public bool Equals(Plane o) => this == o;
        public bool EpsilonEquals(Plane o, double eps) => m_origin.EpsilonEquals(o.m_origin, eps) && m_x.EpsilonEquals(o.m_x, eps) && m_y.EpsilonEquals(o.m_y, eps) && m_z.EpsilonEquals(o.m_z, eps);
        public override bool Equals(object obj) => obj is Plane p && this == p;
        public override int GetHashCode() => m_origin.GetHashCode() ^ (m_z.GetHashCode() * 397);
        public override string ToString() => "Origin=" + m_origin + " XAxis=" + m_x + ", YAxis=" + m_y + ", ZAxis=" + m_z;
    }
}
