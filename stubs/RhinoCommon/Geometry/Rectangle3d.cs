// Stand-in for the geometry library: Rectangle3d (plane and two intervals).
using System;
using System.Collections.Generic;
using System.Linq;
namespace Rhino.Geometry
{
    [Serializable]
    public partial struct Rectangle3d : IEquatable<Rectangle3d>
    {
        Plane m_plane; Interval m_x, m_y;
        public Rectangle3d(Plane plane, double width, double height) : this(plane, new Interval(0, width), new Interval(0, height)) { }
        public Rectangle3d(Plane plane, Interval width, Interval height) { m_plane = plane; m_x = width; m_y = height; }
        public Rectangle3d(Plane plane, Point3d cornerA, Point3d cornerB)
        {
            m_plane = plane;
            plane.ClosestParameter(cornerA, out double ax, out double ay); plane.ClosestParameter(cornerB, out double bx, out double by);
            m_x = new Interval(ax, bx); m_y = new Interval(ay, by);
        }
        public static Rectangle3d Unset => new Rectangle3d(Plane.Unset, Interval.Unset, Interval.Unset);
        // the first four vertices: corner 0, then along x, the opposite corner and along y
        public static Rectangle3d CreateFromPolyline(IEnumerable<Point3d> polyline)
        {
            var p = polyline?.Take(4).ToList();
            if (p == null || p.Count < 4) return Unset;
            var plane = new Plane(p[0], p[1] - p[0], p[3] - p[0]);
            if (!plane.IsValid) return Unset;
            return new Rectangle3d(plane, new Interval(0, (p[1] - p[0]) * plane.XAxis), new Interval(0, (p[3] - p[0]) * plane.YAxis));
        }
        public Plane Plane { get => m_plane; set => m_plane = value; }
        public Interval X { get => m_x; set => m_x = value; }
        public Interval Y { get => m_y; set => m_y = value; }
        public double Width => Math.Abs(m_x.Length);
        public double Height => Math.Abs(m_y.Length);
        public double Area => Width * Height;
        public double Circumference => 2 * (Width + Height);
        public Point3d Center => m_plane.PointAt(m_x.Mid, m_y.Mid);
        public bool IsValid => m_plane.IsValid && m_x.IsValid && m_y.IsValid;
        public BoundingBox BoundingBox => new BoundingBox(new[] { Corner(0), Corner(1), Corner(2), Corner(3) });
        public Point3d Corner(int index)
        {
            switch (index)
            {
                case 0: return m_plane.PointAt(m_x.T0, m_y.T0);
                case 1: return m_plane.PointAt(m_x.T1, m_y.T0);
                case 2: return m_plane.PointAt(m_x.T1, m_y.T1);
                case 3: return m_plane.PointAt(m_x.T0, m_y.T1);
                default: return Point3d.Unset;
            }
        }
        public Point3d PointAt(double x, double y) => m_plane.PointAt(m_x.ParameterAt(x), m_y.ParameterAt(y));
        public Point3d ClosestPoint(Point3d point)
        {
            m_plane.ClosestParameter(point, out double s, out double t);
            return m_plane.PointAt(RhinoMath.Clamp(s, m_x.Min, m_x.Max), RhinoMath.Clamp(t, m_y.Min, m_y.Max));
        }
        public void RecenterPlane(int index) => RecenterPlane(Corner(index));
        public void RecenterPlane(Point3d origin)
        {
            m_plane.ClosestParameter(origin, out double s, out double t);
            m_plane.Origin = m_plane.PointAt(s, t);
            m_x = new Interval(m_x.T0 - s, m_x.T1 - s); m_y = new Interval(m_y.T0 - t, m_y.T1 - t);
        }
        public Polyline ToPolyline() => new Polyline(5) { Corner(0), Corner(1), Corner(2), Corner(3), Corner(0) };
        public bool Transform(Transform xform)
        {
            // maps the corners and refits; shears and perspective give a parallelogram fit
            var c = new[] { Corner(0), Corner(1), Corner(2), Corner(3), Corner(0) };
            for (int i = 0; i < c.Length; i++) c[i].Transform(xform);
            var r = CreateFromPolyline(c); if (!r.IsValid) return false;
            this = r; return true;
        }
        public static bool operator ==(Rectangle3d a, Rectangle3d b) => a.m_plane == b.m_plane && a.m_x == b.m_x && a.m_y == b.m_y;
        public static bool operator !=(Rectangle3d a, Rectangle3d b) => !(a == b);
        public bool Equals(Rectangle3d o) => this == o;
        public override bool Equals(object obj) => obj is Rectangle3d r && this == r;
        public override int GetHashCode() => m_plane.GetHashCode() ^ m_x.GetHashCode() ^ (m_y.GetHashCode() * 397);
    }
}
