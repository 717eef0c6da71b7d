// Stand-in for the geometry library: curve intersections (curve-curve, self, plane, surface, Brep) found by
// sampling, then refined by bisection or alternating closest points.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
namespace Rhino.Geometry.Intersect
{
    public partial class IntersectionEvent
    {
        public bool IsOverlap { get; internal set; }
        public bool IsPoint => !IsOverlap;
        public Point3d PointA { get; internal set; }
        public Point3d PointA2 { get; internal set; }
        public Point3d PointB { get; internal set; }
        public Point3d PointB2 { get; internal set; }
        public double ParameterA => OverlapA.T0;
        public double ParameterB => OverlapB.T0;
        public Interval OverlapA { get; internal set; }
        public Interval OverlapB { get; internal set; }
        internal static IntersectionEvent At(Curve a, double ta, Curve b, double tb, Point3d pb)
        {
            var pa = a.PointAt(ta); return new IntersectionEvent { PointA = pa, PointA2 = pa, PointB = pb, PointB2 = pb, OverlapA = new Interval(ta, ta), OverlapB = new Interval(tb, tb) };
        }
    }

    public partial class CurveIntersections : IEnumerable<IntersectionEvent>, IDisposable
    {
        internal readonly List<IntersectionEvent> m_list = new List<IntersectionEvent>();
        public int Count => m_list.Count;
        public IntersectionEvent this[int index] => m_list[index];
        /// <summary>
        /// Dispose does nothing in this stub, whereas the RhinoCommon class releases the native
        /// intersection list it wraps.
        /// </summary>
        public void Dispose() { }
        public IEnumerator<IntersectionEvent> GetEnumerator() => m_list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public static partial class Intersection
    {
        // parameters in dom where f changes sign (or is zero), by bisection
        static List<double> Roots(Curve c, Interval dom, Func<double, double> f)
        {
            var ts = c.Samples(32).Where(t => t > dom.Min && t < dom.Max).ToList(); ts.Insert(0, dom.Min); ts.Add(dom.Max);
            var r = new List<double>(); double fa = f(ts[0]); if (fa == 0) r.Add(ts[0]);
            for (int i = 1; i < ts.Count; i++)
            {
                double a = ts[i - 1], b = ts[i], fb = f(b);
                if (fb == 0) r.Add(b);
                else if (fa != 0 && (fa < 0) != (fb < 0)) { double lo = a, hi = b, flo = fa; for (int k = 0; k < 80; k++) { double m = 0.5 * (lo + hi), fm = f(m); if ((fm < 0) == (flo < 0)) { lo = m; flo = fm; } else hi = m; } r.Add(0.5 * (lo + hi)); }
                fa = fb;
            }
            return r;
        }
        public static CurveIntersections CurvePlane(Curve curve, Plane plane, double tolerance)
        {
            var x = new CurveIntersections(); if (curve == null) return x;
            if (curve.TryGetPlane(out Plane cp, tolerance) && Math.Abs(Math.Abs(cp.ZAxis * plane.ZAxis) - 1) < 1e-12 && Math.Abs(plane.DistanceTo(curve.PointAtStart)) <= tolerance)
            {
                // the whole curve lies in the plane
                var d = curve.Domain; x.m_list.Add(new IntersectionEvent { IsOverlap = true, PointA = curve.PointAtStart, PointA2 = curve.PointAtEnd, PointB = curve.PointAtStart, PointB2 = curve.PointAtEnd, OverlapA = d, OverlapB = d });
                return x;
            }
            foreach (var t in Roots(curve, curve.Domain, t => plane.DistanceTo(curve.PointAt(t)))) { var p = curve.PointAt(t); x.m_list.Add(IntersectionEvent.At(curve, t, curve, t, plane.ClosestPoint(p))); }
            return x;
        }
        // signed distance to the surface along its normal at the closest point
        public static CurveIntersections CurveSurface(Curve curve, Interval curveDomain, Surface surface, double tolerance, double overlapTolerance)
        {
            // overlapTolerance is ignored and no overlap event is ever produced here. RhinoCommon
            // reports curve stretches lying on the surface as overlap events.
            var x = new CurveIntersections(); if (curve == null || surface == null) return x;
            foreach (var t in Roots(curve, curveDomain, t => { var p = curve.PointAt(t); surface.ClosestPoint(p, out double u, out double v); return (p - surface.PointAt(u, v)) * surface.NormalAt(u, v); }))
            {
                var p = curve.PointAt(t); var q = surface.ClosestPoint(p); if (p.DistanceTo(q) <= Math.Max(tolerance, 1e-6)) x.m_list.Add(IntersectionEvent.At(curve, t, curve, t, q));
            }
            return x;
        }
        public static CurveIntersections CurveSurface(Curve curve, Surface surface, double tolerance, double overlapTolerance) => CurveSurface(curve, curve.Domain, surface, tolerance, overlapTolerance);
        public static bool CurveBrep(Curve curve, Brep brep, double tolerance, out Curve[] overlapCurves, out Point3d[] intersectionPoints)
        {
            // overlapCurves is always an empty array here, and the method always returns true.
            // RhinoCommon returns the curve segments that overlap the Brep and returns false when
            // the intersection fails.
            overlapCurves = new Curve[0]; var pts = new List<Point3d>(); CurveBrep(curve, brep, tolerance, 0, out double[] ts);
            foreach (var t in ts) pts.Add(curve.PointAt(t)); intersectionPoints = pts.ToArray(); return true;
        }
        public static bool CurveBrep(Curve curve, Brep brep, double tolerance, double angleTolerance, out double[] t)
        {
            // angleTolerance is ignored in this stub.
            var r = new List<double>();
            foreach (var f in brep.Faces)
                foreach (var e in CurveSurface(curve, f, tolerance, tolerance))
                {
                    f.ClosestPoint(e.PointA, out double u, out double v);
                    if (f.IsPointOnFace(u, v) != PointFaceRelation.Exterior && !r.Any(q => Math.Abs(q - e.ParameterA) <= RhinoMath.SqrtEpsilon)) r.Add(e.ParameterA);
                }
            r.Sort(); t = r.ToArray(); return true;
        }
        // polyline samples of both curves give candidates; alternating closest points refine them;
        // runs of A within the tolerance of B become overlaps
        public static CurveIntersections CurveCurve(Curve curveA, Curve curveB, double tolerance, double overlapTolerance)
        {
            // overlapTolerance is ignored here: Find detects overlaps with tolerance alone.
            // RhinoCommon uses overlapTolerance to decide overlap events.
            var x = new CurveIntersections(); if (curveA == null || curveB == null) return x;
            Find(curveA, curveB, tolerance, x, (i, j) => true);
            return x;
        }
        public static CurveIntersections CurveSelf(Curve curve, double tolerance)
        {
            var x = new CurveIntersections(); if (curve == null) return x;
            var n = curve.Samples(16).Count(); bool closed = curve.IsClosed;
            Find(curve, curve, tolerance, x, (i, j) => j > i + 1 && !(closed && i == 0 && j == n - 2));
            double step = 2 * curve.Domain.Length / n;
            x.m_list.RemoveAll(e => e.IsOverlap || Math.Abs(e.ParameterA - e.ParameterB) <= step || (closed && curve.Domain.Length - Math.Abs(e.ParameterA - e.ParameterB) <= step));
            // each crossing is found from both sides: keep one
            x.m_list.RemoveAll(e => e.ParameterA > e.ParameterB);
            return x;
        }
        static void Find(Curve a, Curve b, double tol, CurveIntersections x, Func<int, int, bool> pair)
        {
            double[] ta = a.Samples(16).ToArray(), tb = b.Samples(16).ToArray();
            var pa = ta.Select(a.PointAt).ToArray(); var pb = tb.Select(b.PointAt).ToArray();
            // overlaps: consecutive samples of A (and their middles) within tol of B
            bool Near(double t) { var p = a.PointAt(t); b.ClosestPoint(p, out double s); return b.PointAt(s).DistanceTo(p) <= tol; }
            var on = ta.Select(Near).ToArray(); var overlaps = new List<Interval>();
            if (!ReferenceEquals(a, b))
                for (int i = 0; i + 1 < ta.Length; i++)
                {
                    if (!(on[i] && on[i + 1] && Near(0.5 * (ta[i] + ta[i + 1])))) continue;
                    if (overlaps.Count > 0 && overlaps[overlaps.Count - 1].T1 == ta[i]) overlaps[overlaps.Count - 1] = new Interval(overlaps[overlaps.Count - 1].T0, ta[i + 1]); else overlaps.Add(new Interval(ta[i], ta[i + 1]));
                }
            foreach (var o in overlaps)
            {
                b.ClosestPoint(a.PointAt(o.T0), out double s0); b.ClosestPoint(a.PointAt(o.T1), out double s1);
                x.m_list.Add(new IntersectionEvent { IsOverlap = true, OverlapA = o, OverlapB = new Interval(s0, s1), PointA = a.PointAt(o.T0), PointA2 = a.PointAt(o.T1), PointB = b.PointAt(s0), PointB2 = b.PointAt(s1) });
            }
            var found = new List<(double, double)>();
            for (int i = 0; i + 1 < pa.Length; i++)
                for (int j = 0; j + 1 < pb.Length; j++)
                {
                    if (!pair(i, j)) continue;
                    Line la = new Line(pa[i], pa[i + 1]), lb = new Line(pb[j], pb[j + 1]);
                    double reach = tol + 0.25 * (la.Length + lb.Length);
                    if (!Intersection.LineLine(la, lb, out double u, out double v, 0, true)) { u = la.ClosestParameter(lb.From); v = 0; if (la.DistanceTo(lb.From, true) > reach) continue; }
                    if (la.PointAt(u).DistanceTo(lb.PointAt(v)) > reach) continue;
                    double s = ta[i] + (ta[i + 1] - ta[i]) * RhinoMath.Clamp(u, 0, 1), t = tb[j] + (tb[j + 1] - tb[j]) * RhinoMath.Clamp(v, 0, 1);
                    for (int k = 0; k < 10; k++) { t = b.Refine(a.PointAt(s), t); s = a.Refine(b.PointAt(t), s); }
                    // Gauss-Newton on A(s) - B(t) = 0
                    for (int k = 0; k < 30; k++)
                    {
                        var da = a.Eval(s, 1, false); var db = b.Eval(t, 1, false); var r = da[0] - db[0];
                        double a11 = da[1] * da[1], a12 = -(da[1] * db[1]), a22 = db[1] * db[1], g1 = da[1] * r, g2 = -(db[1] * r), det = a11 * a22 - a12 * a12;
                        if (Math.Abs(det) < 1e-20 * Math.Max(1e-300, a11 * a22)) break;
                        double ns = RhinoMath.Clamp(s - (g1 * a22 - g2 * a12) / det, a.Domain.Min, a.Domain.Max), nt = RhinoMath.Clamp(t - (a11 * g2 - a12 * g1) / det, b.Domain.Min, b.Domain.Max);
                        if (a.PointAt(ns).DistanceTo(b.PointAt(nt)) > r.Length) break; s = ns; t = nt;
                    }
                    if (a.PointAt(s).DistanceTo(b.PointAt(t)) > tol || overlaps.Any(o => o.IncludesParameter(s))) continue;
                    double eps = 1e-7 * Math.Max(1, a.Domain.Length);
                    if (found.Any(f => Math.Abs(f.Item1 - s) <= eps || a.PointAt(f.Item1).DistanceTo(a.PointAt(s)) <= tol)) continue;
                    found.Add((s, t));
                }
            foreach (var (s, t) in found.OrderBy(f => f.Item1)) x.m_list.Add(IntersectionEvent.At(a, s, b, t, b.PointAt(t)));
            x.m_list.Sort((e, f) => e.ParameterA.CompareTo(f.ParameterA));
        }
        // distance along the ray to the triangle, or -1 (Moller-Trumbore)
        internal static double RayTriangle(Point3d origin, Vector3d dir, Point3d a, Point3d b, Point3d c)
        {
            Vector3d e1 = b - a, e2 = c - a, p = Vector3d.CrossProduct(dir, e2); double det = e1 * p; if (Math.Abs(det) < 1e-14) return -1;
            var s = origin - a; double u = (s * p) / det; if (u < 0 || u > 1) return -1;
            var q = Vector3d.CrossProduct(s, e1); double v = (dir * q) / det; if (v < 0 || u + v > 1) return -1;
            double t = (e2 * q) / det; return t > 0 ? t : -1;
        }
    }
}
