// Stand-in for the geometry library: Line.
using System;
using System.Collections.Generic;
using System.Globalization;
namespace Rhino.Geometry
{
    [Serializable]
    public partial struct Line : IEquatable<Line>
    {
        public Point3d From, To;
        public Line(Point3d from, Point3d to) { From = from; To = to; }
        public Line(Point3d start, Vector3d span) { From = start; To = start + span; }
        public Line(Point3d start, Vector3d direction, double length)
        {
            Vector3d d = direction; if (!d.Unitize()) d = Vector3d.ZAxis;
            From = start; To = start + d * length;
        }
        public Line(double x0, double y0, double z0, double x1, double y1, double z1) { From = new Point3d(x0, y0, z0); To = new Point3d(x1, y1, z1); }
        public static Line Unset => new Line(Point3d.Unset, Point3d.Unset);
        public double FromX { get => From.X; set => From.X = value; }
        public double FromY { get => From.Y; set => From.Y = value; }
        public double FromZ { get => From.Z; set => From.Z = value; }
        public double ToX { get => To.X; set => To.X = value; }
        public double ToY { get => To.Y; set => To.Y = value; }
        public double ToZ { get => To.Z; set => To.Z = value; }
        public Point3d this[int i] { get => i == 0 ? From : To; set { if (i == 0) From = value; else To = value; } }
        public bool IsValid => From.IsValid && To.IsValid && From != To;
        public Vector3d Direction => To - From;
        public Vector3d UnitTangent { get { Vector3d d = Direction; d.Unitize(); return d; } }
        public double Length
        {
            get => From.DistanceTo(To);
            // A zero-length line is lengthened along the world x axis in this stub, whereas
            // Rhino's setter falls back to the z axis, as this stub's own length constructor does.
            set { Vector3d d = UnitTangent; if (d.IsZero) d = Vector3d.XAxis; To = From + d * value; }
        }
        public BoundingBox BoundingBox => new BoundingBox(new[] { From, To });
        public Point3d PointAt(double t) => From + (To - From) * t;
        public double ClosestParameter(Point3d p)
        {
            Vector3d d = Direction; double l2 = d * d;
            return l2 > 0 ? ((p - From) * d) / l2 : 0.0;
        }
        public Point3d ClosestPoint(Point3d p, bool limitToFiniteSegment)
        {
            double t = ClosestParameter(p);
            if (limitToFiniteSegment) t = RhinoMath.Clamp(t, 0, 1);
            return PointAt(t);
        }
        public double DistanceTo(Point3d p, bool limitToFiniteSegment) => p.DistanceTo(ClosestPoint(p, limitToFiniteSegment));
        public void Flip() { Point3d t = From; From = To; To = t; }
        public bool Transform(Transform xf) { From.Transform(xf); To.Transform(xf); return true; }
        public bool Extend(double startLength, double endLength)
        {
            Vector3d d = UnitTangent; if (d.IsZero) return false;
            Point3d a = From - d * startLength, b = To + d * endLength; From = a; To = b; return true;
        }
        public bool ExtendThroughBox(BoundingBox box) => ExtendThroughBox(box, 0.0);
        public bool ExtendThroughBox(BoundingBox box, double additionalLength)
        {
            // clip the infinite line to the box slabs, then pad both ends
            if (!box.IsValid || !IsValid) return false;
            Vector3d d = Direction; double t0 = double.NegativeInfinity, t1 = double.PositiveInfinity;
            for (int k = 0; k < 3; k++)
            {
                if (Math.Abs(d[k]) <= RhinoMath.ZeroTolerance) { if (From[k] < box.Min[k] || From[k] > box.Max[k]) return false; continue; }
                double a = (box.Min[k] - From[k]) / d[k], b = (box.Max[k] - From[k]) / d[k];
                t0 = Math.Max(t0, Math.Min(a, b)); t1 = Math.Min(t1, Math.Max(a, b));
            }
            if (t0 > t1) return false;
            Point3d p0 = PointAt(t0), p1 = PointAt(t1); Vector3d u = UnitTangent;
            From = p0 - u * additionalLength; To = p1 + u * additionalLength; return true;
        }
        public static bool TryFitLineToPoints(IEnumerable<Point3d> points, out Line fitLine)
        {
            // least squares line: through the centroid along the principal axis of the scatter
            fitLine = Unset;
            var pts = new List<Point3d>(points ?? new Point3d[0]);
            if (pts.Count < 2) return false;
            Point3d c = Point3d.Origin; foreach (var p in pts) c += p; c /= pts.Count;
            Plane.PrincipalAxes(pts, c, out Vector3d[] axes, out double[] _);
            Vector3d dir = axes[0];
            double t0 = double.MaxValue, t1 = double.MinValue;
            foreach (var p in pts) { double t = (p - c) * dir; t0 = Math.Min(t0, t); t1 = Math.Max(t1, t); }
            if (t1 - t0 <= 0) return false;
            fitLine = new Line(c + dir * t0, c + dir * t1);
            return true;
        }
        public static bool operator ==(Line a, Line b) => a.From == b.From && a.To == b.To;
        public static bool operator !=(Line a, Line b) => !(a == b);
        public bool Equals(Line o) => this == o;
        public bool EpsilonEquals(Line o, double eps) => From.EpsilonEquals(o.From, eps) && To.EpsilonEquals(o.To, eps);
        public override bool Equals(object obj) => obj is Line l && this == l;
        public override int GetHashCode() => From.GetHashCode() ^ (To.GetHashCode() * 397);
        public override string ToString() => string.Format(CultureInfo.InvariantCulture, "{0},{1},{2},{3},{4},{5}", From.X, From.Y, From.Z, To.X, To.Y, To.Z);
    }
}
