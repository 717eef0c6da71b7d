// Stand-in for the geometry library: Box (plane and three intervals).
using System;
namespace Rhino.Geometry
{
    [Serializable]
    public partial struct Box
    {
        Plane m_plane; Interval m_x, m_y, m_z;
        public Box(Plane basePlane, Interval xSize, Interval ySize, Interval zSize) { m_plane = basePlane; m_x = xSize; m_y = ySize; m_z = zSize; }
        public Box(BoundingBox bbox)
        {
            m_plane = Plane.WorldXY;
            m_x = new Interval(bbox.Min.X, bbox.Max.X); m_y = new Interval(bbox.Min.Y, bbox.Max.Y); m_z = new Interval(bbox.Min.Z, bbox.Max.Z);
        }
        public static Box Unset => new Box(Plane.Unset, Interval.Unset, Interval.Unset, Interval.Unset);
        public Plane Plane { get => m_plane; set => m_plane = value; }
        public Interval X { get => m_x; set => m_x = value; }
        public Interval Y { get => m_y; set => m_y = value; }
        public Interval Z { get => m_z; set => m_z = value; }
        public bool IsValid => m_plane.IsValid && m_x.IsValid && m_y.IsValid && m_z.IsValid && m_x.T0 <= m_x.T1 && m_y.T0 <= m_y.T1 && m_z.T0 <= m_z.T1;
        public Point3d Center => m_plane.PointAt(m_x.Mid, m_y.Mid, m_z.Mid);
        public double Volume => Math.Abs(m_x.Length * m_y.Length * m_z.Length);
        public double Area { get { double a = Math.Abs(m_x.Length), b = Math.Abs(m_y.Length), c = Math.Abs(m_z.Length); return 2 * (a * b + b * c + c * a); } }
        public BoundingBox BoundingBox => new BoundingBox(GetCorners());
        public Point3d PointAt(double x, double y, double z) => m_plane.PointAt(m_x.ParameterAt(x), m_y.ParameterAt(y), m_z.ParameterAt(z));
        public Point3d[] GetCorners()
        {
            Interval x = m_x, y = m_y, z = m_z; var p = m_plane;
            return new[] { p.PointAt(x.T0, y.T0, z.T0), p.PointAt(x.T1, y.T0, z.T0), p.PointAt(x.T1, y.T1, z.T0), p.PointAt(x.T0, y.T1, z.T0),
                           p.PointAt(x.T0, y.T0, z.T1), p.PointAt(x.T1, y.T0, z.T1), p.PointAt(x.T1, y.T1, z.T1), p.PointAt(x.T0, y.T1, z.T1) };
        }
        public void Inflate(double amount) => Inflate(amount, amount, amount);
        public void Inflate(double xAmount, double yAmount, double zAmount)
        {
            m_x = new Interval(m_x.T0 - xAmount, m_x.T1 + xAmount); m_y = new Interval(m_y.T0 - yAmount, m_y.T1 + yAmount); m_z = new Interval(m_z.T0 - zAmount, m_z.T1 + zAmount);
        }
        public Point3d ClosestPoint(Point3d point)
        {
            var d = point - m_plane.Origin;
            return m_plane.PointAt(RhinoMath.Clamp(d * m_plane.XAxis, m_x.Min, m_x.Max), RhinoMath.Clamp(d * m_plane.YAxis, m_y.Min, m_y.Max), RhinoMath.Clamp(d * m_plane.ZAxis, m_z.Min, m_z.Max));
        }
        public bool Contains(Point3d point)
        {
            var d = point - m_plane.Origin;
            return m_x.IncludesParameter(d * m_plane.XAxis) && m_y.IncludesParameter(d * m_plane.YAxis) && m_z.IncludesParameter(d * m_plane.ZAxis);
        }
    }
}
