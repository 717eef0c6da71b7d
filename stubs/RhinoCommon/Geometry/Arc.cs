// Stand-in for the geometry library: Arc (plane, radius and angle interval).
using System;
namespace Rhino.Geometry
{
    [Serializable]
    public partial struct Arc : IEquatable<Arc>
    {
        Plane m_plane; double m_radius; Interval m_angle;
        public Arc(Circle circle, double angleRadians) : this(circle, new Interval(0, angleRadians)) { }
        public Arc(Circle circle, Interval angleIntervalRadians) { m_plane = circle.Plane; m_radius = circle.Radius; m_angle = angleIntervalRadians; }
        public Arc(Plane plane, double radius, double angleRadians) { m_plane = plane; m_radius = radius; m_angle = new Interval(0, angleRadians); }
        public Arc(Point3d center, double radius, double angleRadians) : this(new Circle(center, radius), angleRadians) { }
        public Arc(Plane plane, Point3d center, double radius, double angleRadians) : this(new Circle(plane, center, radius), angleRadians) { }
        public Arc(Point3d startPoint, Point3d pointOnInterior, Point3d endPoint)
        {
            this = Unset;
            var c = new Circle(startPoint, pointOnInterior, endPoint); if (!c.IsValid) return;
            // circle plane starts at startPoint and runs towards pointOnInterior
            c.ClosestParameter(pointOnInterior, out double tm); c.ClosestParameter(endPoint, out double te);
            if (tm > te) { c.Reverse(); c.ClosestParameter(endPoint, out te); }
            m_plane = c.Plane; m_radius = c.Radius; m_angle = new Interval(0, te);
        }
        public Arc(Point3d pointA, Vector3d tangentA, Point3d pointB)
        {
            this = Unset;
            var c = new Circle(pointA, tangentA, pointB); if (!c.IsValid) return;
            c.ClosestParameter(pointB, out double te);
            m_plane = c.Plane; m_radius = c.Radius; m_angle = new Interval(0, te);
        }
        public static Arc Unset => new Arc { m_plane = Plane.Unset, m_radius = RhinoMath.UnsetValue, m_angle = Interval.Unset };
        public bool IsValid => m_plane.IsValid && RhinoMath.IsValidDouble(m_radius) && m_radius > 0 && m_angle.IsIncreasing && m_angle.Length <= 2 * Math.PI + RhinoMath.ZeroTolerance;
        public bool IsCircle => Math.Abs(Math.Abs(m_angle.Length) - 2 * Math.PI) <= RhinoMath.ZeroTolerance;
        public Plane Plane { get => m_plane; set => m_plane = value; }
        public double Radius { get => m_radius; set => m_radius = value; }
        public Point3d Center { get => m_plane.Origin; set => m_plane.Origin = value; }
        public double Circumference => 2 * Math.PI * Math.Abs(m_radius);
        public double Length => Math.Abs(m_angle.Length * m_radius);
        public Interval AngleDomain { get => m_angle; set => m_angle = value; }
        public double StartAngle { get => m_angle.T0; set => m_angle.T0 = value; }
        public double EndAngle { get => m_angle.T1; set => m_angle.T1 = value; }
        public double Angle { get => m_angle.Length; set => m_angle.T1 = m_angle.T0 + value; }
        Circle AsCircle => new Circle(m_plane, m_radius);
        public Point3d StartPoint => PointAt(m_angle.T0);
        public Point3d MidPoint => PointAt(m_angle.Mid);
        public Point3d EndPoint => PointAt(m_angle.T1);
        public Point3d PointAt(double t) => AsCircle.PointAt(t);
        public Vector3d TangentAt(double t) => AsCircle.TangentAt(t);
        public double ClosestParameter(Point3d testPoint)
        {
            AsCircle.ClosestParameter(testPoint, out double t);
            while (t < m_angle.T0) t += 2 * Math.PI;
            while (t > m_angle.T0 + 2 * Math.PI) t -= 2 * Math.PI;
            if (t <= m_angle.T1) return t;
            return testPoint.DistanceTo(StartPoint) <= testPoint.DistanceTo(EndPoint) ? m_angle.T0 : m_angle.T1;
        }
        public Point3d ClosestPoint(Point3d testPoint) => PointAt(ClosestParameter(testPoint));
        public BoundingBox BoundingBox()
        {
            var b = new BoundingBox(new[] { StartPoint, EndPoint });
            // coordinate k is extreme where tan t = Y_k / X_k
            for (int k = 0; k < 3; k++)
                for (double t = Math.Atan2(m_plane.YAxis[k], m_plane.XAxis[k]) - 4 * Math.PI; t <= m_angle.T1; t += Math.PI)
                    if (t > m_angle.T0) b.Union(PointAt(t));
            return b;
        }
        public void Reverse() { m_angle = new Interval(-m_angle.T1, -m_angle.T0); m_plane.YAxis = -m_plane.YAxis; m_plane.ZAxis = -m_plane.ZAxis; }
        public bool Trim(Interval domain) { if (!domain.IsIncreasing) return false; m_angle = domain; return true; }
        public bool Transform(Transform xform)
        {
            var c = AsCircle; if (!c.Transform(xform)) return false;
            m_plane = c.Plane; m_radius = c.Radius; return true;
        }
        public static bool operator ==(Arc a, Arc b) => a.m_plane == b.m_plane && a.m_radius == b.m_radius && a.m_angle == b.m_angle;
        public static bool operator !=(Arc a, Arc b) => !(a == b);
        public bool Equals(Arc o) => this == o;
        public bool EpsilonEquals(Arc o, double eps) => m_plane.EpsilonEquals(o.m_plane, eps) && Math.Abs(m_radius - o.m_radius) <= eps && m_angle.EpsilonEquals(o.m_angle, eps);
        public override bool Equals(object obj) => obj is Arc a && this == a;
        public override int GetHashCode() => m_plane.GetHashCode() ^ m_radius.GetHashCode() ^ m_angle.GetHashCode();
    }
}
