// Stand-in for the geometry library: Circle.
using System;
namespace Rhino.Geometry
{
    [Serializable]
    public partial struct Circle : IEquatable<Circle>
    {
        internal Plane m_plane; internal double m_radius;
        public Circle(double radius) : this(Plane.WorldXY, radius) { }
        public Circle(Plane plane, double radius) { m_plane = plane; m_radius = radius; }
        public Circle(Point3d center, double radius) { m_plane = Plane.WorldXY; m_plane.Origin = center; m_radius = radius; }
        public Circle(Plane plane, Point3d center, double radius) { m_plane = plane; m_plane.Origin = center; m_radius = radius; }
        public Circle(Arc arc) { m_plane = arc.Plane; m_radius = arc.Radius; }
        public Circle(Point3d point1, Point3d point2, Point3d point3)
        {
            this = Unset;
            Vector3d a = point2 - point1, b = point3 - point1, n = Vector3d.CrossProduct(a, b);
            double nn = n * n; if (nn <= 0) return;
            // circumcenter of the triangle
            var c = point1 + (Vector3d.CrossProduct(n, a) * (b * b) + Vector3d.CrossProduct(b, n) * (a * a)) / (2 * nn);
            m_plane = new Plane(c, point1 - c, Vector3d.CrossProduct(n, point1 - c));
            m_radius = c.DistanceTo(point1);
        }
        public Circle(Point3d startPoint, Vector3d tangentAtP, Point3d pointOnCircle)
        {
            this = Unset;
            var d = pointOnCircle - startPoint; var t = tangentAtP; if (!t.Unitize()) return;
            var n = d - (d * t) * t; if (!n.Unitize()) return;
            double r = (d * d) / (2 * (d * n)); var c = startPoint + n * r;
            m_plane = new Plane(c, startPoint - c, t); m_radius = Math.Abs(r);
        }
        public static Circle Unset => new Circle(Plane.Unset, RhinoMath.UnsetValue);
        public Plane Plane { get => m_plane; set => m_plane = value; }
        public double Radius { get => m_radius; set => m_radius = value; }
        public Point3d Center { get => m_plane.Origin; set => m_plane.Origin = value; }
        public Vector3d Normal => m_plane.ZAxis;
        public double Circumference => 2 * Math.PI * Math.Abs(m_radius);
        public bool IsValid => m_plane.IsValid && RhinoMath.IsValidDouble(m_radius) && m_radius > 0;
        public BoundingBox BoundingBox
        {
            get
            {
                var c = Center; Vector3d x = m_plane.XAxis, y = m_plane.YAxis; double r = m_radius;
                var e = new Vector3d(r * Math.Sqrt(x.X * x.X + y.X * y.X), r * Math.Sqrt(x.Y * x.Y + y.Y * y.Y), r * Math.Sqrt(x.Z * x.Z + y.Z * y.Z));
                return new BoundingBox(c - e, c + e);
            }
        }
        public Point3d PointAt(double t) => m_plane.PointAt(m_radius * Math.Cos(t), m_radius * Math.Sin(t));
        public Vector3d TangentAt(double t) { var v = -Math.Sin(t) * m_plane.XAxis + Math.Cos(t) * m_plane.YAxis; v.Unitize(); return v; }
        public Vector3d DerivativeAt(int derivative, double t)
        {
            double r = m_radius, c = Math.Cos(t), s = Math.Sin(t);
            switch (((derivative % 4) + 4) % 4)
            {
                case 0: return r * c * m_plane.XAxis + r * s * m_plane.YAxis;
                case 1: return -r * s * m_plane.XAxis + r * c * m_plane.YAxis;
                case 2: return -r * c * m_plane.XAxis - r * s * m_plane.YAxis;
                default: return r * s * m_plane.XAxis - r * c * m_plane.YAxis;
            }
        }
        public bool ClosestParameter(Point3d testPoint, out double t)
        {
            m_plane.ClosestParameter(testPoint, out double u, out double v);
            t = (u == 0 && v == 0) ? 0 : Math.Atan2(v, u); if (t < 0) t += 2 * Math.PI;
            return true;
        }
        public Point3d ClosestPoint(Point3d testPoint) { ClosestParameter(testPoint, out double t); return PointAt(t); }
        public bool Transform(Transform xform)
        {
            // scales the radius by the mapped x axis length; non-uniform scaling is not a circle
            var px = Center + m_plane.XAxis * m_radius; var p = m_plane;
            if (!p.Transform(xform)) return false; px.Transform(xform);
            m_radius = p.Origin.DistanceTo(px); m_plane = p; return true;
        }
        public bool Translate(Vector3d delta) => m_plane.Translate(delta);
        public bool Rotate(double angle, Vector3d axis) => m_plane.Rotate(angle, axis, Center);
        public bool Rotate(double angle, Vector3d axis, Point3d point) => m_plane.Rotate(angle, axis, point);
        public void Reverse() { m_plane.YAxis = -m_plane.YAxis; m_plane.ZAxis = -m_plane.ZAxis; }
        public static bool operator ==(Circle a, Circle b) => a.m_plane == b.m_plane && a.m_radius == b.m_radius;
        public static bool operator !=(Circle a, Circle b) => !(a == b);
        public bool Equals(Circle o) => this == o;
        public bool EpsilonEquals(Circle o, double eps) => m_plane.EpsilonEquals(o.m_plane, eps) && Math.Abs(m_radius - o.m_radius) <= eps;
        public override bool Equals(object obj) => obj is Circle c && this == c;
        public override int GetHashCode() => m_plane.GetHashCode() ^ m_radius.GetHashCode();
    }
}
