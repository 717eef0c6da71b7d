// Stand-in for the structural CAD program's API: 3-D value geometry (Tekla.Structures.Geometry3d), real math.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Tekla.Structures.Geometry3d
{
    public partial class Point
    {
        public double X, Y, Z;
        public Point() { }
        public Point(double x, double y, double z = 0) { X = x; Y = y; Z = z; }
        public Point(Point p) { X = p.X; Y = p.Y; Z = p.Z; }
        public void Translate(double dx, double dy, double dz) { X += dx; Y += dy; Z += dz; }
        public static Point operator +(Point a, Point b) => new Point(a.X + b.X, a.Y + b.Y, a.Z + b.Z);
        public static Point operator -(Point a, Point b) => new Point(a.X - b.X, a.Y - b.Y, a.Z - b.Z);
        public static bool operator ==(Point a, Point b) => ReferenceEquals(a, b) || (!(a is null) && a.Equals(b));
        public static bool operator !=(Point a, Point b) => !(a == b);
        internal const double Eps = 1e-6;
        public override bool Equals(object o) => o is Point p && Math.Abs(p.X - X) < Eps && Math.Abs(p.Y - Y) < Eps && Math.Abs(p.Z - Z) < Eps;
        public override int GetHashCode() => Math.Round(X, 4).GetHashCode() ^ Math.Round(Y, 4).GetHashCode() * 31 ^ Math.Round(Z, 4).GetHashCode() * 17;
        public override string ToString() => FormattableString.Invariant($"({X:0.000}, {Y:0.000}, {Z:0.000})");
    }

    public partial class Vector : Point
    {
        public Vector() { }
        public Vector(double x, double y, double z) : base(x, y, z) { }
        public Vector(Point p) : base(p) { }
        public double GetLength() => Math.Sqrt(X * X + Y * Y + Z * Z);
        public double Dot(Vector v) => X * v.X + Y * v.Y + Z * v.Z;
        public Vector Cross(Vector v) => Cross(this, v);
        public static Vector Cross(Vector a, Vector b) => new Vector(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X);
        public double Normalize() => Normalize(1.0);
        public double Normalize(double length)
        {
            double l = GetLength();
            if (l == 0) return 0;
            X *= length / l; Y *= length / l; Z *= length / l;
            return l;
        }
        public double GetAngleBetween(Vector v)
        {
            double l = GetLength() * v.GetLength();
            return l == 0 ? 0 : Math.Acos(Math.Max(-1, Math.Min(1, Dot(v) / l)));
        }
        public static Vector operator *(double s, Vector v) => new Vector(v.X * s, v.Y * s, v.Z * s);
        public static Vector operator *(Vector v, double s) => s * v;
    }

    public partial interface ICurve { }

    public partial class LineSegment : ICurve
    {
        public Point StartPoint { get; set; }
        public Point EndPoint { get; set; }
        public LineSegment() { StartPoint = new Point(); EndPoint = new Point(); }
        public LineSegment(Point start, Point end) { StartPoint = start; EndPoint = end; }
        public double Length() => new Vector(EndPoint - StartPoint).GetLength();
    }

    public partial class PolyLine : ICurve
    {
        public ArrayList Points { get; set; }
        public PolyLine(IEnumerable points) { Points = new ArrayList(points.Cast<object>().ToList()); }
    }

    public partial class Arc : ICurve
    {
        public Point StartPoint { get; private set; }
        public Point EndPoint { get; private set; }
        public Point ArcMiddlePoint { get; private set; }
        public Arc(Point start, Point end, Point middle) { StartPoint = start; EndPoint = end; ArcMiddlePoint = middle; }
        // Arc around a centre, from a start point, turning by angle (radians) right-handed about the normal.
        public Arc(Point center, Point start, Vector normal, double angle)
        {
            StartPoint = new Point(start);
            ArcMiddlePoint = MatrixFactory.Rotate(angle / 2, normal, center).Transform(start);
            EndPoint = MatrixFactory.Rotate(angle, normal, center).Transform(start);
        }
    }

    public partial class Polycurve : ICurve, IEnumerable
    {
        internal readonly List<ICurve> Segments = new List<ICurve>();
        public Polycurve() { }
        public Polycurve(PolyLine polyLine)
        {
            for (int i = 0; i + 1 < polyLine.Points.Count; i++)
                Segments.Add(new LineSegment((Point)polyLine.Points[i], (Point)polyLine.Points[i + 1]));
        }
        public IEnumerator GetEnumerator() => Segments.GetEnumerator();
    }

    public partial class PolycurveGeometryBuilder
    {
        readonly Polycurve _curve = new Polycurve();
        public PolycurveGeometryBuilder Append(ICurve segment) { _curve.Segments.Add(segment); return this; }
        public Polycurve GetPolycurve() { var p = new Polycurve(); p.Segments.AddRange(_curve.Segments); return p; }
    }

    public partial class GeometricPlane
    {
        public Point Origin { get; set; }
        public Vector Normal { get; set; }
        public GeometricPlane() { Origin = new Point(); Normal = new Vector(0, 0, 1); }
        public GeometricPlane(Point origin, Vector normal) { Origin = origin; Normal = normal; }
    }

    public partial class CoordinateSystem
    {
        public Point Origin { get; set; } = new Point();
        public Vector AxisX { get; set; } = new Vector(1, 0, 0);
        public Vector AxisY { get; set; } = new Vector(0, 1, 0);
        public CoordinateSystem() { }
        public CoordinateSystem(Point origin, Vector axisX, Vector axisY) { Origin = origin; AxisX = axisX; AxisY = axisY; }
    }

    // Affine transform: rows 0-2 hold the images of the unit axes, row 3 the translation.
    public partial class Matrix
    {
        internal readonly double[,] M = new double[4, 3] { { 1, 0, 0 }, { 0, 1, 0 }, { 0, 0, 1 }, { 0, 0, 0 } };
        public Point Transform(Point p) => new Point(
            p.X * M[0, 0] + p.Y * M[1, 0] + p.Z * M[2, 0] + M[3, 0],
            p.X * M[0, 1] + p.Y * M[1, 1] + p.Z * M[2, 1] + M[3, 1],
            p.X * M[0, 2] + p.Y * M[1, 2] + p.Z * M[2, 2] + M[3, 2]);
    }

    public static partial class MatrixFactory
    {
        public static Matrix Rotate(double angle, Vector axis) => Rotate(angle, axis, new Point());
        internal static Matrix Rotate(double angle, Vector axis, Point center)
        {
            var u = new Vector(axis); u.Normalize();
            double c = Math.Cos(angle), s = Math.Sin(angle), t = 1 - c;
            var m = new Matrix();
            double[,] r = {
                { t * u.X * u.X + c, t * u.X * u.Y + s * u.Z, t * u.X * u.Z - s * u.Y },
                { t * u.X * u.Y - s * u.Z, t * u.Y * u.Y + c, t * u.Y * u.Z + s * u.X },
                { t * u.X * u.Z + s * u.Y, t * u.Y * u.Z - s * u.X, t * u.Z * u.Z + c } };
            for (int i = 0; i < 3; i++) for (int j = 0; j < 3; j++) m.M[i, j] = r[i, j];
            var moved = m.Transform(center);
            m.M[3, 0] = center.X - moved.X; m.M[3, 1] = center.Y - moved.Y; m.M[3, 2] = center.Z - moved.Z;
            return m;
        }
        // Local coordinates of the system to global ones.
        internal static Matrix ToGlobal(CoordinateSystem cs)
        {
            var x = new Vector(cs.AxisX); x.Normalize();
            var y = new Vector(cs.AxisY); y.Normalize();
            var z = x.Cross(y);
            var m = new Matrix();
            Point[] rows = { x, y, z, cs.Origin };
            for (int i = 0; i < 4; i++) { m.M[i, 0] = rows[i].X; m.M[i, 1] = rows[i].Y; m.M[i, 2] = rows[i].Z; }
            return m;
        }
    }

    public partial class FacetedBrepFaceHole
    {
        public IList<Vector> Vertices { get; internal set; }
    }

    public partial class FacetedBrepFace
    {
        public IList<Vector> Vertices { get; internal set; }
        public IList<FacetedBrepFaceHole> Holes { get; internal set; }
        public bool HasHoles => Holes.Count > 0;
    }

    // Vertices plus faces given as vertex index loops; inner loops (holes) keyed by face index.
    public partial class FacetedBrep
    {
        public IList<Vector> Vertices { get; }
        public IList<FacetedBrepFace> Faces { get; }
        public FacetedBrep(Vector[] vertices, int[][] outerWires, IDictionary<int, int[][]> innerWires)
        {
            Vertices = vertices;
            Faces = outerWires.Select((w, i) => new FacetedBrepFace
            {
                Vertices = w.Select(k => vertices[k]).ToList(),
                Holes = (innerWires != null && innerWires.TryGetValue(i, out var holes) ? holes : new int[0][])
                    .Select(h => new FacetedBrepFaceHole { Vertices = h.Select(k => vertices[k]).ToList() }).ToList()
            }).ToList();
        }
    }

    public partial class FacetedBrepWithNormals : FacetedBrep
    {
        public IList<Vector> Normals { get; }
        public FacetedBrepWithNormals(Vector[] vertices, int[][] outerWires, IDictionary<int, int[][]> innerWires, Vector[] normals)
            : base(vertices, outerWires, innerWires) { Normals = normals; }
    }
}
