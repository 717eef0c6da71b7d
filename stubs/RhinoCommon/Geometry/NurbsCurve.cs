// Stand-in for the geometry library: NurbsCurve (control points, weights and knots, evaluated by B-spline basis sums) and its point and knot lists.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Rhino.Geometry.Collections;
namespace Rhino.Geometry
{
    [Serializable]
    public partial struct ControlPoint
    {
        public ControlPoint(Point3d pt) : this(pt, 1.0) { }
        public ControlPoint(Point3d pt, double weight) { Location = pt; Weight = weight; }
        public ControlPoint(double x, double y, double z) : this(new Point3d(x, y, z)) { }
        public Point3d Location { get; set; }
        public double Weight { get; set; }
        public double X => Location.X;
        public double Y => Location.Y;
        public double Z => Location.Z;
        public static ControlPoint Unset => new ControlPoint(Point3d.Unset, RhinoMath.UnsetValue);
    }

    // knots are stored as the library counts them: pointCount + degree - 1, without the two end knots of the textbook vector
    public partial class NurbsCurve : Curve
    {
        int m_order; bool m_periodic;
        public NurbsCurve(int degree, int pointCount) : this(3, false, degree + 1, pointCount) { }
        /// <summary>
        /// The dimension and rational arguments are ignored. The curve is always three-dimensional,
        /// and IsRational becomes true only once some weight differs from 1. RhinoCommon makes the
        /// curve rational when asked.
        /// </summary>
        public NurbsCurve(int dimension, bool rational, int order, int pointCount)
        {
            m_order = order; Points = new NurbsCurvePointList(this, pointCount); Knots = new NurbsCurveKnotList(this, Math.Max(0, pointCount + order - 2));
            for (int i = 0; i < pointCount; i++) Points[i] = new ControlPoint(Point3d.Origin);
        }
        public NurbsCurve(NurbsCurve other) : this(3, false, other.m_order, other.Points.Count)
        {
            m_periodic = other.m_periodic; for (int i = 0; i < Points.Count; i++) Points[i] = other.Points[i];
            for (int i = 0; i < Knots.Count; i++) Knots[i] = other.Knots[i];
        }
        public NurbsCurvePointList Points { get; }
        public NurbsCurveKnotList Knots { get; }
        public int Order => m_order;
        public override int Degree => m_order - 1;
        public bool IsRational => Points.Any(p => p.Weight != 1.0);
        public override bool IsPeriodic => m_periodic;
        public override bool IsValid
        {
            get
            {
                int n = Points.Count, p = Degree; if (p < 1 || n < m_order || Knots.Count != n + p - 1) return false;
                for (int i = 1; i < Knots.Count; i++) if (!(Knots[i] >= Knots[i - 1])) return false;
                return Knots[p - 1] < Knots[n - 1] && Points.All(c => c.Location.IsValid && c.Weight > 0);
            }
        }
        public override Interval Domain
        {
            get => Knots.Count == 0 ? Interval.Unset : new Interval(Knots[Degree - 1], Knots[Points.Count - 1]);
            set { var d = Domain; for (int i = 0; i < Knots.Count; i++) Knots[i] = value.ParameterAt(d.NormalizedParameterAt(Knots[i])); }
        }
        internal override double[] Breaks { get { var d = Domain; return Knots.Where(k => k >= d.T0 && k <= d.T1).Distinct().ToArray(); } }
        internal NurbsCurve WithKnots(IList<double> knots) { for (int i = 0; i < Knots.Count && i < knots.Count; i++) Knots[i] = knots[i]; return this; }

        public static NurbsCurve Create(bool periodic, int degree, IEnumerable<Point3d> points)
        {
            var pts = points?.ToList(); if (pts == null || pts.Count < 2 || degree < 1) return null;
            if (periodic && pts.Count > 2 && pts[0].DistanceTo(pts[pts.Count - 1]) <= RhinoMath.ZeroTolerance) pts.RemoveAt(pts.Count - 1);
            if (periodic && pts.Count < 3) return null;
            int p = Math.Min(degree, pts.Count - (periodic ? 0 : 1)); if (periodic) pts.AddRange(pts.Take(p).ToList());
            var c = new NurbsCurve(3, false, p + 1, pts.Count) { m_periodic = periodic };
            for (int i = 0; i < pts.Count; i++) c.Points[i] = new ControlPoint(pts[i]);
            for (int i = 0; i < c.Knots.Count; i++) c.Knots[i] = periodic ? i - (p - 1) : RhinoMath.Clamp(i - (p - 1), 0, pts.Count - p);
            return c;
        }
        public static NurbsCurve CreateFromLine(Line line) => new LineCurve(line).ToNurbsCurve();
        public static NurbsCurve CreateFromArc(Arc arc) => new ArcCurve(arc).ToNurbsCurve();
        public static NurbsCurve CreateFromCircle(Circle circle) => new ArcCurve(circle).ToNurbsCurve();

        public double GrevilleParameter(int index) { double s = 0; for (int i = 0; i < Degree; i++) s += Knots[index + i]; return s / Degree; }

        // the textbook knot vector and homogeneous points
        internal double[] FullKnots() { var k = Knots.ToArray(); var u = new double[k.Length + 2]; Array.Copy(k, 0, u, 1, k.Length); u[0] = k[0]; u[u.Length - 1] = k[k.Length - 1]; return u; }
        double[][] Homogeneous() => Points.Select(c => new[] { c.Location.X * c.Weight, c.Location.Y * c.Weight, c.Location.Z * c.Weight, c.Weight }).ToArray();
        void SetFrom(double[] u, double[][] h)
        {
            Points.Reset(h.Length); for (int i = 0; i < h.Length; i++) Points[i] = new ControlPoint(new Point3d(h[i][0] / h[i][3], h[i][1] / h[i][3], h[i][2] / h[i][3]), h[i][3]);
            Knots.Reset(u.Skip(1).Take(u.Length - 2));
        }

        // B-spline basis function i of degree p at u (der 0 or 1); "below" takes left-hand limits
        internal static double Basis(double[] U, int i, int p, double u, int der) => Basis(U, i, p, u, der, u >= U[U.Length - p - 1]);
        static double Basis(double[] U, int i, int p, double u, int der, bool below)
        {
            if (der > 0)
            {
                if (p == 0) return 0;
                double a = U[i + p] - U[i], b = U[i + p + 1] - U[i + 1];
                return (a > 0 ? p / a * Basis(U, i, p - 1, u, der - 1, below) : 0) - (b > 0 ? p / b * Basis(U, i + 1, p - 1, u, der - 1, below) : 0);
            }
            if (p == 0) return (below ? U[i] < u && u <= U[i + 1] : U[i] <= u && u < U[i + 1]) ? 1 : 0;
            double l = U[i + p] - U[i], r = U[i + p + 1] - U[i + 1];
            return (l > 0 ? (u - U[i]) / l * Basis(U, i, p - 1, u, 0, below) : 0) + (r > 0 ? (U[i + p + 1] - u) / r * Basis(U, i + 1, p - 1, u, 0, below) : 0);
        }
        internal override Vector3d[] Eval(double t, int n, bool below)
        {
            var d = Domain; t = RhinoMath.Clamp(t, d.T0, d.T1); if (t >= d.T1) below = true; else if (t <= d.T0) below = false;
            var U = FullKnots(); var H = Homogeneous(); int p = Degree; var A = new double[n + 1][];
            for (int k = 0; k <= n; k++)
            {
                A[k] = new double[4];
                if (p < 0) continue;
                for (int i = 0; i < H.Length; i++) { double b = Basis(U, i, p, t, 0, below); if (b != 0) for (int j = 0; j < 4; j++) A[k][j] += b * H[i][j]; }
                // control points of the derivative curve
                var H2 = new double[Math.Max(0, H.Length - 1)][];
                for (int i = 0; i < H2.Length; i++) { double den = U[i + p + 1] - U[i + 1]; H2[i] = new double[4]; if (den > 0) for (int j = 0; j < 4; j++) H2[i][j] = p * (H[i + 1][j] - H[i][j]) / den; }
                H = H2; U = U.Skip(1).Take(U.Length - 2).ToArray(); p--;
            }
            var C = new Vector3d[n + 1];
            for (int k = 0; k <= n; k++)
            {
                var v = new Vector3d(A[k][0], A[k][1], A[k][2]);
                for (int i = 1; i <= k; i++) v -= Binomial(k, i) * A[i][3] * C[k - i];
                C[k] = v / A[0][3];
            }
            return C;
        }
        static double Binomial(int n, int k) { double r = 1; for (int i = 1; i <= k; i++) r = r * (n - k + i) / i; return r; }

        // Boehm knot insertion up to multiplicity p
        internal void InsertKnot(double u, int times)
        {
            var U = FullKnots().ToList(); var H = Homogeneous().ToList(); int p = Degree;
            for (int s = 0; s < times; s++)
            {
                int n = H.Count, k = p; while (k + 1 <= n - 1 && U[k + 1] <= u) k++;
                var Q = new List<double[]>();
                for (int i = 0; i <= n; i++)
                {
                    if (i <= k - p) Q.Add(H[i]);
                    else if (i > k) Q.Add(H[i - 1]);
                    else { double a = (u - U[i]) / (U[i + p] - U[i]); Q.Add(Enumerable.Range(0, 4).Select(j => a * H[i][j] + (1 - a) * H[i - 1][j]).ToArray()); }
                }
                H = Q; U.Insert(k + 1, u);
            }
            SetFrom(U.ToArray(), H.ToArray());
        }
        int Multiplicity(double u) => Knots.Count(k => k == u);
        internal override Curve SubCurve(double t0, double t1)
        {
            var c = new NurbsCurve(this); int p = Degree;
            c.InsertKnot(t0, Math.Max(0, p - c.Multiplicity(t0))); c.InsertKnot(t1, Math.Max(0, p - c.Multiplicity(t1)));
            int j = c.Knots.ToList().IndexOf(t0), l = c.Knots.ToList().IndexOf(t1);
            var r = new NurbsCurve(3, false, m_order, l - j + 1);
            for (int i = 0; i < r.Points.Count; i++) r.Points[i] = c.Points[j + i];
            for (int i = 0; i < r.Knots.Count; i++) r.Knots[i] = c.Knots[j + i];
            return r;
        }
        public override bool Reverse()
        {
            var pts = Points.Reverse().ToArray(); var k = Knots.Reverse().Select(x => -x).ToArray();
            for (int i = 0; i < pts.Length; i++) Points[i] = pts[i]; for (int i = 0; i < k.Length; i++) Knots[i] = k[i]; return true;
        }
        public override bool Transform(Transform xform)
        {
            for (int i = 0; i < Points.Count; i++) { var c = Points[i]; var p = c.Location; p.Transform(xform); c.Location = p; Points[i] = c; }
            return true;
        }
        public override GeometryBase Duplicate() => new NurbsCurve(this);
        public override NurbsCurve ToNurbsCurve() => new NurbsCurve(this);
        public override BoundingBox GetBoundingBox(bool accurate) => accurate ? base.GetBoundingBox(true) : new BoundingBox(Points.Select(c => c.Location));
        public override bool TryGetPolyline(out Polyline polyline)
        {
            polyline = null; if (Degree != 1) return false;
            polyline = new Polyline(Points.Select(c => c.Location)); return true;
        }
        public override bool ChangeClosedCurveSeam(double t)
        {
            var d = Domain; if (!IsClosed) return false; if (t <= d.T0 || t >= d.T1) return true;
            var a = (NurbsCurve)SubCurve(t, d.T1); var b = (NurbsCurve)SubCurve(d.T0, t); b.Domain = new Interval(d.T1, d.T1 + t - d.T0);
            var j = Join(new[] { a, b }); if (j == null) return false;
            Points.Reset(j.Points.Count); for (int i = 0; i < j.Points.Count; i++) Points[i] = j.Points[i]; Knots.Reset(j.Knots); m_periodic = false; return true;
        }
        // joins clamped curves of one degree that follow each other in parameter and space
        internal static NurbsCurve Join(IList<NurbsCurve> parts)
        {
            int p = parts[0].Degree; if (parts.Any(c => c.Degree != p)) return null;
            var pts = new List<ControlPoint>(parts[0].Points); var knots = new List<double>(parts[0].Knots);
            foreach (var c in parts.Skip(1)) { pts.AddRange(c.Points.Skip(1)); knots.AddRange(c.Knots.Skip(p)); }
            var r = new NurbsCurve(3, false, p + 1, pts.Count); for (int i = 0; i < pts.Count; i++) r.Points[i] = pts[i];
            r.Knots.Reset(knots); return r;
        }
        // exact for non-rational curves: interpolates itself at the Greville points of the raised knot vector
        public bool IncreaseDegree(int desiredDegree)
        {
            // Rational curves are refused here and the call returns false, whereas RhinoCommon
            // raises the degree of rational curves too.
            int p = Degree, q = desiredDegree; if (q == p) return true; if (q < p || IsRational || m_periodic) return false;
            var U = FullKnots(); var nu = new List<double>();
            foreach (var g in U.GroupBy(x => x)) nu.AddRange(Enumerable.Repeat(g.Key, g.Count() + q - p));
            var NU = nu.ToArray(); int n = NU.Length - q - 1;
            var par = Enumerable.Range(0, n).Select(i => NU.Skip(i + 1).Take(q).Average()).ToArray();
            var rows = par.Select(u => Enumerable.Range(0, n).Select(i => Basis(NU, i, q, u, 0)).ToArray()).ToList();
            var cps = Solve(rows, par.Select(u => (Vector3d)PointAt(u)).ToList()); if (cps == null) return false;
            m_order = q + 1; SetFrom(NU, cps.Select(v => new[] { v.X, v.Y, v.Z, 1.0 }).ToArray()); return true;
        }

        // knots for n control points of degree p over the parameters u: averaging when n equals the
        // number of parameters, else spread evenly over them
        internal static double[] AveragedKnots(double[] u, int p, int n)
        {
            int m = u.Length; var U = new double[n + p + 1];
            for (int i = 0; i <= p; i++) { U[i] = u[0]; U[n + i] = u[m - 1]; }
            for (int j = 1; j < n - p; j++)
            {
                if (n == m) { double s = 0; for (int i = j; i < j + p; i++) s += u[i]; U[p + j] = s / p; continue; }
                double d = (double)m / (n - p), x = j * d; int i2 = Math.Max(1, Math.Min(m - 1, (int)x)); double a = x - i2;
                U[p + j] = (1 - a) * u[i2 - 1] + a * u[i2];
            }
            return U;
        }
        // square linear system by Gaussian elimination with partial pivoting
        internal static Vector3d[] Solve(List<double[]> rows, List<Vector3d> rhs)
        {
            int n = rows.Count; if (n == 0 || rows[0].Length != n) return null;
            var a = rows.Select(r => (double[])r.Clone()).ToArray(); var b = rhs.ToArray();
            for (int c = 0; c < n; c++)
            {
                int piv = c; for (int r = c + 1; r < n; r++) if (Math.Abs(a[r][c]) > Math.Abs(a[piv][c])) piv = r;
                if (Math.Abs(a[piv][c]) < 1e-14) return null;
                (a[c], a[piv]) = (a[piv], a[c]); (b[c], b[piv]) = (b[piv], b[c]);
                for (int r = c + 1; r < n; r++) { double f = a[r][c] / a[c][c]; if (f == 0) continue; for (int j = c; j < n; j++) a[r][j] -= f * a[c][j]; b[r] -= f * b[c]; }
            }
            var x = new Vector3d[n];
            for (int r = n - 1; r >= 0; r--) { var s = b[r]; for (int j = r + 1; j < n; j++) s -= a[r][j] * x[j]; x[r] = s / a[r][r]; }
            return x;
        }
    }
}

namespace Rhino.Geometry.Collections
{
    public partial class NurbsCurvePointList : IEnumerable<ControlPoint>
    {
        readonly NurbsCurve m_curve; List<ControlPoint> m_list;
        internal NurbsCurvePointList(NurbsCurve curve, int count) { m_curve = curve; m_list = new List<ControlPoint>(new ControlPoint[count]); }
        internal void Reset(int count) => m_list = new List<ControlPoint>(new ControlPoint[count]);
        public int Count => m_list.Count;
        public ControlPoint this[int index] { get => m_list[index]; set => m_list[index] = value; }
        /// <summary>
        /// This overload keeps the existing weight at that index. RhinoCommon's overload without a
        /// weight sets the weight to 1.
        /// </summary>
        public bool SetPoint(int index, Point3d point) { m_list[index] = new ControlPoint(point, m_list[index].Weight); return true; }
        public bool SetPoint(int index, Point3d point, double weight) { m_list[index] = new ControlPoint(point, weight); return true; }
        public Polyline ControlPolygon() => new Polyline(m_list.Select(c => c.Location));
        public IEnumerator<ControlPoint> GetEnumerator() => m_list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public partial class NurbsCurveKnotList : IEnumerable<double>
    {
        readonly NurbsCurve m_curve; List<double> m_list;
        internal NurbsCurveKnotList(NurbsCurve curve, int count) { m_curve = curve; m_list = new List<double>(new double[count]); }
        internal void Reset(IEnumerable<double> knots) => m_list = new List<double>(knots);
        public int Count => m_list.Count;
        public double this[int index] { get => m_list[index]; set => m_list[index] = value; }
        // clamped ends, evenly spaced inside
        public bool CreateUniformKnots(double knotSpacing)
        {
            if (knotSpacing <= 0) return false; int p = m_curve.Degree, n = m_curve.Points.Count;
            for (int i = 0; i < m_list.Count; i++) m_list[i] = knotSpacing * RhinoMath.Clamp(i - (p - 1), 0, n - p);
            return true;
        }
        public IEnumerator<double> GetEnumerator() => m_list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
