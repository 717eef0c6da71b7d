// Stand-in for the geometry library: BoundingBox.
using System;
using System.Collections.Generic;
using System.Globalization;
namespace Rhino.Geometry
{
    [Serializable]
    public partial struct BoundingBox
    {
        Point3d m_min, m_max;
        public BoundingBox(Point3d min, Point3d max) { m_min = min; m_max = max; }
        public BoundingBox(double minX, double minY, double minZ, double maxX, double maxY, double maxZ) : this(new Point3d(minX, minY, minZ), new Point3d(maxX, maxY, maxZ)) { }
        public BoundingBox(IEnumerable<Point3d> points) : this(points, Geometry.Transform.Identity) { }
        public BoundingBox(IEnumerable<Point3d> points, Transform xform)
        {
            m_min = new Point3d(1, 1, 1); m_max = new Point3d(-1, -1, -1);
            bool first = true;
            if (points != null)
                foreach (var q in points)
                {
                    var p = q; p.Transform(xform);
                    if (first) { m_min = p; m_max = p; first = false; } else Union(p);
                }
        }
        public static BoundingBox Empty => new BoundingBox(new Point3d(1, 1, 1), new Point3d(-1, -1, -1));
        public static BoundingBox Unset => new BoundingBox(Point3d.Unset, Point3d.Unset);
        public Point3d Min { get => m_min; set => m_min = value; }
        public Point3d Max { get => m_max; set => m_max = value; }
        public bool IsValid => m_min.IsValid && m_max.IsValid && m_min.X <= m_max.X && m_min.Y <= m_max.Y && m_min.Z <= m_max.Z;
        public Point3d Center => 0.5 * (m_min + m_max);
        public Vector3d Diagonal => m_max - m_min;
        public double Volume { get { var d = Diagonal; return IsValid ? d.X * d.Y * d.Z : 0; } }
        public double Area { get { var d = Diagonal; return IsValid ? 2 * (d.X * d.Y + d.Y * d.Z + d.Z * d.X) : 0; } }
        public Point3d PointAt(double tx, double ty, double tz) => new Point3d(m_min.X + tx * (m_max.X - m_min.X), m_min.Y + ty * (m_max.Y - m_min.Y), m_min.Z + tz * (m_max.Z - m_min.Z));
        public Point3d Corner(bool minX, bool minY, bool minZ) => new Point3d(minX ? m_min.X : m_max.X, minY ? m_min.Y : m_max.Y, minZ ? m_min.Z : m_max.Z);
        public Point3d[] GetCorners()
        {
            if (!IsValid) return null;
            Point3d a = m_min, b = m_max;
            return new[] { new Point3d(a.X, a.Y, a.Z), new Point3d(b.X, a.Y, a.Z), new Point3d(b.X, b.Y, a.Z), new Point3d(a.X, b.Y, a.Z),
                           new Point3d(a.X, a.Y, b.Z), new Point3d(b.X, a.Y, b.Z), new Point3d(b.X, b.Y, b.Z), new Point3d(a.X, b.Y, b.Z) };
        }
        public Point3d ClosestPoint(Point3d p) => new Point3d(RhinoMath.Clamp(p.X, m_min.X, m_max.X), RhinoMath.Clamp(p.Y, m_min.Y, m_max.Y), RhinoMath.Clamp(p.Z, m_min.Z, m_max.Z));
        public Point3d FurthestPoint(Point3d p) => new Point3d(p.X - m_min.X > m_max.X - p.X ? m_min.X : m_max.X, p.Y - m_min.Y > m_max.Y - p.Y ? m_min.Y : m_max.Y, p.Z - m_min.Z > m_max.Z - p.Z ? m_min.Z : m_max.Z);
        public bool Contains(Point3d p) => Contains(p, false);
        public bool Contains(Point3d p, bool strict)
        {
            if (!IsValid || !p.IsValid) return false;
            return strict
                ? p.X > m_min.X && p.Y > m_min.Y && p.Z > m_min.Z && p.X < m_max.X && p.Y < m_max.Y && p.Z < m_max.Z
                : p.X >= m_min.X && p.Y >= m_min.Y && p.Z >= m_min.Z && p.X <= m_max.X && p.Y <= m_max.Y && p.Z <= m_max.Z;
        }
        public bool Contains(BoundingBox box) => Contains(box, false);
        public bool Contains(BoundingBox box, bool strict) => box.IsValid && Contains(box.Min, strict) && Contains(box.Max, strict);
        public void Inflate(double amount) => Inflate(amount, amount, amount);
        public void Inflate(double x, double y, double z)
        {
            if (!IsValid) return;
            m_min = new Point3d(m_min.X - x, m_min.Y - y, m_min.Z - z); m_max = new Point3d(m_max.X + x, m_max.Y + y, m_max.Z + z);
        }
        public void Union(Point3d p)
        {
            if (!p.IsValid) return;
            if (!IsValid) { m_min = p; m_max = p; return; }
            m_min = new Point3d(Math.Min(m_min.X, p.X), Math.Min(m_min.Y, p.Y), Math.Min(m_min.Z, p.Z));
            m_max = new Point3d(Math.Max(m_max.X, p.X), Math.Max(m_max.Y, p.Y), Math.Max(m_max.Z, p.Z));
        }
        public void Union(BoundingBox other)
        {
            if (!other.IsValid) return;
            if (!IsValid) { this = other; return; }
            Union(other.Min); Union(other.Max);
        }
        public static BoundingBox Union(BoundingBox a, BoundingBox b) { a.Union(b); return a; }
        public static BoundingBox Union(BoundingBox a, Point3d p) { a.Union(p); return a; }
        public static BoundingBox Intersection(BoundingBox a, BoundingBox b)
        {
            if (!a.IsValid || !b.IsValid) return Empty;
            var r = new BoundingBox(new Point3d(Math.Max(a.Min.X, b.Min.X), Math.Max(a.Min.Y, b.Min.Y), Math.Max(a.Min.Z, b.Min.Z)),
                                    new Point3d(Math.Min(a.Max.X, b.Max.X), Math.Min(a.Max.Y, b.Max.Y), Math.Min(a.Max.Z, b.Max.Z)));
            return r.IsValid ? r : Empty;
        }
        public bool Transform(Transform xf)
        {
            var c = GetCorners(); if (c == null) return false;
            this = new BoundingBox(c, xf); return true;
        }
        public override string ToString() => string.Format(CultureInfo.InvariantCulture, "{0} - {1}", m_min, m_max);
    }
}
