// Stand-in for the geometry library: Curve, the abstract curve; shared evaluation, measuring and editing done from each type's own evaluator.
using System;
using System.Collections.Generic;
using System.Linq;
namespace Rhino.Geometry
{
    public enum BlendContinuity { Position = 0, Tangency = 1, Curvature = 2 }
    public enum CurveExtensionStyle { Line = 0, Arc = 1, Smooth = 2 }
    public enum CurveKnotStyle { Uniform = 0, Chord = 1, ChordSquareRoot = 2, SqrtChord = 2, UniformPeriodic = 3, ChordPeriodic = 4, ChordSquareRootPeriodic = 5 }
    public enum CurveOffsetCornerStyle { None = 0, Sharp = 1, Round = 2, Smooth = 3, Chamfer = 4 }
    public enum CurveEnd { None = 0, Start = 1, End = 2, Both = 3 }
    [Flags] public enum CurveSimplifyOptions { None = 0, SplitAtFullyMultipleKnots = 1, RebuildLines = 2, RebuildArcs = 4, RebuildRationals = 8, AdjustG1 = 16, Merge = 32, All = 63 }
    public enum Continuity { None = 0, C0_continuous = 1, C1_continuous = 2, C2_continuous = 3, G1_continuous = 4, G2_continuous = 5, C0_locus_continuous = 6, C1_locus_continuous = 7, C2_locus_continuous = 8, G1_locus_continuous = 9, G2_locus_continuous = 10, Cinfinity_continuous = 11 }
    public enum PointContainment { Unset = 0, Inside = 1, Outside = 2, Coincident = 3 }
    public enum CurveEvaluationSide { Default = 0, Below = -1, Above = 1 }

    public abstract partial class Curve : GeometryBase
    {
        // point and derivatives 1..n at t; "below" takes the one-sided value from the left at a break
        internal abstract Vector3d[] Eval(double t, int n, bool below);
        // parameters where the curve may be non-smooth (span ends), increasing, ends included
        internal virtual double[] Breaks => new[] { Domain.T0, Domain.T1 };
        // the piece over [t0, t1], t0 < t1 inside the domain
        internal abstract Curve SubCurve(double t0, double t1);
        public abstract Interval Domain { get; set; }
        public abstract int Degree { get; }
        public abstract bool Reverse();
        public abstract NurbsCurve ToNurbsCurve();
        public virtual bool IsPeriodic => false;
        public int SpanCount => Breaks.Length - 1;
        public Curve DuplicateCurve() => (Curve)Duplicate();
        /// <summary>
        /// The box is built only from 16 sample points per span, so parts of the curve that bulge
        /// between samples can lie outside it. RhinoCommon's box always encloses the whole curve.
        /// </summary>
        public override BoundingBox GetBoundingBox(bool accurate) => new BoundingBox(Samples(16).Select(PointAt));
        public virtual bool IsClosed => PointAtStart.DistanceTo(PointAtEnd) <= RhinoMath.ZeroTolerance * Math.Max(1, PointAtStart.MaximumCoordinate);

        // evaluation
        public Point3d PointAt(double t) => (Point3d)Eval(t, 0, false)[0];
        public Point3d PointAtStart => PointAt(Domain.T0);
        public Point3d PointAtEnd => PointAt(Domain.T1);
        public Vector3d TangentAt(double t) { var d = Eval(t, 2, false); var v = d[1]; if (!v.Unitize()) { v = d[2]; v.Unitize(); } return v; }
        public Vector3d TangentAtStart => TangentAt(Domain.T0);
        public Vector3d TangentAtEnd => TangentAt(Domain.T1);
        public Vector3d[] DerivativeAt(double t, int derivativeCount) => Eval(t, derivativeCount, false);
        public Vector3d[] DerivativeAt(double t, int derivativeCount, CurveEvaluationSide side) => Eval(t, derivativeCount, side == CurveEvaluationSide.Below);
        public Vector3d CurvatureAt(double t)
        {
            var d = Eval(t, 2, false); double l2 = d[1] * d[1]; if (l2 <= 0) return Vector3d.Zero;
            var u = d[1] / Math.Sqrt(l2); return (d[2] - (d[2] * u) * u) / l2;
        }
        // x along the tangent, y towards the centre of curvature (any normal where straight)
        public bool FrameAt(double t, out Plane plane)
        {
            plane = Plane.Unset; var x = TangentAt(t); if (x.IsZero) return false;
            var y = CurvatureAt(t); if (y.IsTiny(1e-12)) y.PerpendicularTo(x);
            plane = new Plane(PointAt(t), x, y); return plane.IsValid;
        }
        public bool PerpendicularFrameAt(double t, out Plane plane)
        {
            if (!FrameAt(t, out var f)) { plane = Plane.Unset; return false; }
            plane = new Plane(f.Origin, f.YAxis, Vector3d.CrossProduct(f.XAxis, f.YAxis)); return true;
        }
        // rotation minimising frames (double reflection) along increasing parameters
        public Plane[] GetPerpendicularFrames(IEnumerable<double> parameters)
        {
            var ts = parameters.ToArray(); if (ts.Length == 0 || !PerpendicularFrameAt(ts[0], out var f)) return null;
            var r = new Plane[ts.Length]; r[0] = f; Vector3d x = f.XAxis, t0 = f.ZAxis; var p0 = f.Origin;
            for (int i = 1; i < ts.Length; i++)
            {
                if (ts[i] < ts[i - 1]) return null;
                var p1 = PointAt(ts[i]); var t1 = TangentAt(ts[i]); var v1 = p1 - p0; double c1 = v1 * v1;
                Vector3d xl = x, tl = t0;
                if (c1 > 0) { xl = x - (2 / c1) * (v1 * x) * v1; tl = t0 - (2 / c1) * (v1 * t0) * v1; }
                var v2 = t1 - tl; double c2 = v2 * v2; x = c2 > 0 ? xl - (2 / c2) * (v2 * xl) * v2 : xl;
                r[i] = new Plane(p1, x, Vector3d.CrossProduct(t1, x)); p0 = p1; t0 = t1;
            }
            return r;
        }

        // parameters in each span split into k pieces (ends included)
        internal IEnumerable<double> Samples(int k)
        {
            var b = Breaks; yield return b[0];
            for (int i = 0; i + 1 < b.Length; i++) for (int j = 1; j <= k; j++) yield return b[i] + (b[i + 1] - b[i]) * j / k;
        }

        // length by 5 point Gauss-Legendre over each span cut in 8
        static readonly double[] gx = { 0, -0.5384693101056831, 0.5384693101056831, -0.9061798459386640, 0.9061798459386640 };
        static readonly double[] gw = { 0.5688888888888889, 0.4786286704993665, 0.4786286704993665, 0.2369268850561891, 0.2369268850561891 };
        double PieceLength(double a, double b)
        {
            double m = 0.5 * (a + b), h = 0.5 * (b - a), s = 0;
            for (int i = 0; i < 5; i++) s += gw[i] * Eval(m + h * gx[i], 1, false)[1].Length;
            return s * h;
        }
        IEnumerable<(double, double)> Pieces(double a, double b)
        {
            var cuts = new List<double> { a }; cuts.AddRange(Breaks.Where(x => x > a && x < b)); cuts.Add(b);
            for (int i = 0; i + 1 < cuts.Count; i++) for (int j = 0; j < 8; j++) yield return (cuts[i] + (cuts[i + 1] - cuts[i]) * j / 8, cuts[i] + (cuts[i + 1] - cuts[i]) * (j + 1) / 8);
        }
        public virtual double GetLength() => GetLength(Domain);
        public double GetLength(Interval subdomain) { double s = 0; foreach (var (a, b) in Pieces(subdomain.Min, subdomain.Max)) s += PieceLength(a, b); return s; }
        public bool LengthParameter(double segmentLength, out double t)
        {
            t = Domain.T0; double total = GetLength(); if (segmentLength < 0 || segmentLength > total * (1 + 1e-10) + 1e-12) return false;
            double acc = 0;
            foreach (var (a, b) in Pieces(Domain.T0, Domain.T1))
            {
                double l = PieceLength(a, b);
                if (acc + l >= segmentLength)
                {
                    double lo = a, hi = b;
                    for (int i = 0; i < 60; i++) { double m = 0.5 * (lo + hi); if (acc + PieceLength(a, m) < segmentLength) lo = m; else hi = m; }
                    t = 0.5 * (lo + hi); return true;
                }
                acc += l;
            }
            t = Domain.T1; return true;
        }
        public bool NormalizedLengthParameter(double s, out double t) => LengthParameter(s * GetLength(), out t);
        public Point3d PointAtNormalizedLength(double length) => NormalizedLengthParameter(length, out double t) ? PointAt(t) : Point3d.Unset;
        public Point3d PointAtLength(double length) => LengthParameter(length, out double t) ? PointAt(t) : Point3d.Unset;

        // closest point: coarse samples then Newton on (C - p).C' = 0
        public bool ClosestPoint(Point3d testPoint, out double t) => ClosestPoint(testPoint, out t, 0);
        /// <summary>
        /// The search starts from the nearest of 16 samples per span and refines only from there.
        /// On a curve with several near minima it can therefore return a local closest point, where
        /// RhinoCommon returns the global one.
        /// </summary>
        public bool ClosestPoint(Point3d testPoint, out double t, double maximumDistance)
        {
            t = Domain.T0; double best = double.MaxValue;
            foreach (var s in Samples(16)) { double d = PointAt(s).DistanceToSquared(testPoint); if (d < best) { best = d; t = s; } }
            t = Refine(testPoint, t);
            return maximumDistance <= 0 || PointAt(t).DistanceTo(testPoint) <= maximumDistance;
        }
        internal double Refine(Point3d p, double t)
        {
            var dom = Domain;
            for (int i = 0; i < 30; i++)
            {
                var d = Eval(t, 2, false); var e = d[0] - (Vector3d)p; double f = e * d[1], df = d[1] * d[1] + e * d[2];
                if (df <= 0) break;
                double tn = RhinoMath.Clamp(t - f / df, dom.Min, dom.Max);
                if (PointAt(tn).DistanceToSquared(p) > PointAt(t).DistanceToSquared(p)) break;
                if (Math.Abs(tn - t) < 1e-15 * Math.Max(1, Math.Abs(t))) { t = tn; break; }
                t = tn;
            }
            return t;
        }
        public bool ClosestPoints(Curve otherCurve, out Point3d pointOnThisCurve, out Point3d pointOnOtherCurve)
        {
            double bt = Domain.T0, bs = otherCurve.Domain.T0, best = double.MaxValue;
            var other = otherCurve.Samples(16).ToArray();
            foreach (var t in Samples(16)) { var p = PointAt(t); foreach (var s in other) { double d = p.DistanceToSquared(otherCurve.PointAt(s)); if (d < best) { best = d; bt = t; bs = s; } } }
            for (int i = 0; i < 50; i++) { bs = otherCurve.Refine(PointAt(bt), bs); bt = Refine(otherCurve.PointAt(bs), bt); }
            pointOnThisCurve = PointAt(bt); pointOnOtherCurve = otherCurve.PointAt(bs); return true;
        }
        // curves, points and Breps (by the Brep's own closest point); other geometry needs the kernel's closest point and is skipped
        public bool ClosestPoints(IEnumerable<GeometryBase> geometry, out Point3d pointOnCurve, out Point3d pointOnObject, out int whichGeometry)
        {
            pointOnCurve = pointOnObject = Point3d.Unset; whichGeometry = -1; double best = double.MaxValue; int i = -1;
            foreach (var g in geometry)
            {
                i++; Point3d a, b;
                if (g is Curve c) ClosestPoints(c, out a, out b);
                else if (g is Point pt) { b = pt.Location; ClosestPoint(b, out double t); a = PointAt(t); }
                else if (g is Brep br) { a = PointAt(NearestTo(br.ClosestPoint)); b = br.ClosestPoint(a); }
                else continue;
                if (a.DistanceTo(b) < best) { best = a.DistanceTo(b); pointOnCurve = a; pointOnObject = b; whichGeometry = i; }
            }
            return whichGeometry >= 0;
        }
        // the parameter nearest to a set given by its closest point: the nearest sample, then bisection of (C - q).C' = 0 beside it
        double NearestTo(Func<Point3d, Point3d> closest)
        {
            var s = Samples(16).ToArray(); var d = s.Select(t => PointAt(t).DistanceTo(closest(PointAt(t)))).ToList(); int k = d.IndexOf(d.Min());
            double Slope(double t) { var e = Eval(t, 1, false); return (e[0] - (Vector3d)closest((Point3d)e[0])) * e[1]; }
            double lo = s[Math.Max(k - 1, 0)], hi = s[Math.Min(k + 1, s.Length - 1)];
            for (int i = 0; i < 60; i++) { double m = 0.5 * (lo + hi); if (Slope(m) > 0) hi = m; else lo = m; }
            return 0.5 * (lo + hi);
        }

        // division
        public double[] DivideByCount(int segmentCount, bool includeEnds) => DivideByCount(segmentCount, includeEnds, out Point3d[] _);
        public double[] DivideByCount(int segmentCount, bool includeEnds, out Point3d[] points)
        {
            points = null; if (segmentCount < 1) return null;
            double len = GetLength(); var ts = new List<double>();
            int last = IsClosed ? segmentCount - 1 : segmentCount;
            for (int i = includeEnds ? 0 : 1; i <= (includeEnds ? last : Math.Min(last, segmentCount - 1)); i++)
                ts.Add(i == 0 ? Domain.T0 : i == segmentCount ? Domain.T1 : LengthParameter(len * i / segmentCount, out double t) ? t : Domain.T1);
            points = ts.Select(PointAt).ToArray(); return ts.ToArray();
        }
        public double[] DivideByLength(double segmentLength, bool includeEnds) => DivideByLength(segmentLength, includeEnds, out Point3d[] _);
        public double[] DivideByLength(double segmentLength, bool includeEnds, out Point3d[] points)
        {
            points = null; double len = GetLength(); if (segmentLength <= 0 || segmentLength > len) return null;
            var ts = new List<double>(); if (includeEnds) ts.Add(Domain.T0);
            for (int i = 1; i * segmentLength <= len * (1 + 1e-12); i++) if (LengthParameter(Math.Min(i * segmentLength, len), out double t)) ts.Add(t);
            points = ts.Select(PointAt).ToArray(); return ts.ToArray();
        }

        // splitting and trimming
        public Curve Trim(Interval domain) => Trim(domain.T0, domain.T1);
        public Curve Trim(double t0, double t1)
        {
            var d = Domain; t0 = RhinoMath.Clamp(t0, d.Min, d.Max); t1 = RhinoMath.Clamp(t1, d.Min, d.Max);
            if (Math.Abs(t1 - t0) <= RhinoMath.ZeroTolerance * Math.Max(1, d.Length)) return null;
            if (t0 < t1) return SubCurve(t0, t1);
            if (!IsClosed) return null;
            // a decreasing interval on a closed curve runs over the seam
            var pc = new PolyCurve(); if (t0 < d.T1) pc.Append(SubCurve(t0, d.T1)); if (t1 > d.T0) pc.Append(SubCurve(d.T0, t1)); return pc;
        }
        public Curve[] Split(double t) => Split(new[] { t });
        public Curve[] Split(IEnumerable<double> t)
        {
            var d = Domain; double eps = RhinoMath.ZeroTolerance * Math.Max(1, d.Length);
            var cuts = t.Where(x => x > d.T0 + eps && x < d.T1 - eps).OrderBy(x => x).ToList();
            for (int i = cuts.Count - 1; i > 0; i--) if (cuts[i] - cuts[i - 1] <= eps) cuts.RemoveAt(i);
            if (cuts.Count == 0) return new Curve[0];
            var all = new List<double> { d.T0 }; all.AddRange(cuts); all.Add(d.T1);
            var r = new List<Curve>(); for (int i = 0; i + 1 < all.Count; i++) r.Add(SubCurve(all[i], all[i + 1]));
            if (IsClosed && r.Count > 1) { var pc = new PolyCurve(); pc.Append(r[r.Count - 1]); pc.Append(r[0]); r[0] = pc; r.RemoveAt(r.Count - 1); }
            return r.ToArray();
        }

        // shape queries, from samples
        IEnumerable<Point3d> ShapePoints() => Samples(8).Select(PointAt);
        public bool IsLinear() => IsLinear(RhinoMath.ZeroTolerance);
        public bool IsLinear(double tolerance)
        {
            var l = new Line(PointAtStart, PointAtEnd); if (!l.IsValid || IsClosed) return false;
            return ShapePoints().All(p => l.DistanceTo(p, true) <= Math.Max(tolerance, 1e-12 * l.Length));
        }
        public bool IsPlanar() => IsPlanar(RhinoMath.ZeroTolerance);
        public bool IsPlanar(double tolerance) => TryGetPlane(out Plane _, tolerance);
        public bool TryGetPlane(out Plane plane) => TryGetPlane(out plane, RhinoMath.ZeroTolerance);
        public bool TryGetPlane(out Plane plane, double tolerance)
        {
            plane = Plane.Unset; var pts = ShapePoints().ToList(); var o = pts[0];
            // Newell normal of the sample polygon, else the normal of a least squares fit
            var n = Vector3d.Zero; for (int i = 0; i < pts.Count; i++) { var a = pts[i] - o; var b = pts[(i + 1) % pts.Count] - o; n += Vector3d.CrossProduct(a, b); }
            if (!n.Unitize())
            {
                if (IsLinear(tolerance)) { var dir = PointAtEnd - PointAtStart; var y = Vector3d.Zero; y.PerpendicularTo(dir); plane = new Plane(PointAtStart, dir, y); return true; }
                if (Plane.FitPlaneToPoints(pts, out Plane fit) == PlaneFitResult.Failure) return false;
                n = fit.ZAxis;
            }
            // open curves get the normal that points up (or along +y, +x)
            if (!IsClosed && (n.Z < -1e-12 || (Math.Abs(n.Z) <= 1e-12 && (n.Y < -1e-12 || (Math.Abs(n.Y) <= 1e-12 && n.X < 0))))) n = -n;
            var x = Math.Abs(n.Z) > 1 - 1e-12 ? Vector3d.XAxis : Vector3d.CrossProduct(Vector3d.ZAxis, n);
            plane = new Plane(o, x, Vector3d.CrossProduct(n, x));
            var pl = plane; double tol = Math.Max(tolerance, 1e-12 * GetBoundingBox(false).Diagonal.Length);
            return pts.All(p => Math.Abs(pl.DistanceTo(p)) <= tol);
        }
        public PointContainment Contains(Point3d testPoint) => Contains(testPoint, Plane.WorldXY, RhinoMath.SqrtEpsilon);
        public PointContainment Contains(Point3d testPoint, Plane plane) => Contains(testPoint, plane, RhinoMath.SqrtEpsilon);
        public PointContainment Contains(Point3d testPoint, Plane plane, double tolerance)
        {
            if (!IsClosed) return PointContainment.Unset;
            var q = plane.ClosestPoint(testPoint); var c = DuplicateCurve(); c.Transform(Geometry.Transform.PlanarProjection(plane));
            c.ClosestPoint(q, out double ct); if (c.PointAt(ct).DistanceTo(q) <= tolerance) return PointContainment.Coincident;
            plane.ClosestParameter(q, out double qx, out double qy);
            var poly = c.Samples(32).Select(s => { plane.ClosestParameter(c.PointAt(s), out double u, out double v); return (u, v); }).ToList();
            bool inside = false;
            for (int i = 0, j = poly.Count - 1; i < poly.Count; j = i++)
                if ((poly[i].v > qy) != (poly[j].v > qy) && qx < (poly[j].u - poly[i].u) * (qy - poly[i].v) / (poly[j].v - poly[i].v) + poly[i].u) inside = !inside;
            return inside ? PointContainment.Inside : PointContainment.Outside;
        }
        public bool GetNextDiscontinuity(Continuity continuityType, double t0, double t1, out double t)
        {
            t = RhinoMath.UnsetValue; bool locus = continuityType >= Continuity.C0_locus_continuous && continuityType <= Continuity.G2_locus_continuous;
            int order = continuityType == Continuity.Cinfinity_continuous ? 3 : continuityType == Continuity.C2_continuous || continuityType == Continuity.C2_locus_continuous || continuityType == Continuity.G2_continuous || continuityType == Continuity.G2_locus_continuous ? 2 : 1;
            foreach (var b in Breaks)
            {
                if (b <= t0 || b >= t1) continue;
                Vector3d[] l = Eval(b, order, true), r = Eval(b, order, false);
                for (int k = 1; k <= order; k++)
                {
                    Vector3d a = l[k], c = r[k]; double tol = 1e-9 * Math.Max(1, Math.Max(a.Length, c.Length));
                    if (locus || continuityType == Continuity.G1_continuous) { if (k == 1) { a.Unitize(); c.Unitize(); tol = 1e-9; } else { a = CurvatureBelowAbove(b, true); c = CurvatureBelowAbove(b, false); } }
                    if (!a.EpsilonEquals(c, tol)) { t = b; return true; }
                }
            }
            return false;
        }
        Vector3d CurvatureBelowAbove(double t, bool below) { var d = Eval(t, 2, below); double l2 = d[1] * d[1]; if (l2 <= 0) return Vector3d.Zero; var u = d[1] / Math.Sqrt(l2); return (d[2] - (d[2] * u) * u) / l2; }

        // shape recognition
        public virtual bool TryGetPolyline(out Polyline polyline) { polyline = null; return false; }
        /// <summary>
        /// Unless a curve type overrides TryGetPolyline, every curve reports false here.
        /// RhinoCommon also recognises curves such as degree-1 NURBS curves made of straight
        /// segments.
        /// </summary>
        public bool IsPolyline() => TryGetPolyline(out Polyline _);
        public bool TryGetArc(out Arc arc) => TryGetArc(out arc, RhinoMath.ZeroTolerance);
        public virtual bool TryGetArc(out Arc arc, double tolerance)
        {
            // an arc through start, middle and end that every sample lies on
            arc = new Arc(PointAtStart, PointAt(Domain.Mid), PointAtEnd);
            if (IsClosed) { var c = new Circle(PointAtStart, PointAt(Domain.ParameterAt(1.0 / 3)), PointAt(Domain.ParameterAt(2.0 / 3))); if (!c.IsValid) return false; arc = new Arc(c, 2 * Math.PI); }
            if (!arc.IsValid) return false; var a = arc; double tol = Math.Max(tolerance, 1e-9 * arc.Radius);
            return ShapePoints().All(p => Math.Abs(p.DistanceTo(a.Center) - a.Radius) <= tol && Math.Abs(a.Plane.DistanceTo(p)) <= tol);
        }
        /// <summary>
        /// The plane argument is never read in this stub. RhinoCommon uses it as the plane in which
        /// the arc is sought.
        /// </summary>
        public bool TryGetArc(Plane plane, out Arc arc, double tolerance) => TryGetArc(out arc, tolerance);
        public bool IsArc() => TryGetArc(out Arc _);
        public bool IsArc(double tolerance) => TryGetArc(out Arc _, tolerance);
        public bool TryGetCircle(out Circle circle) => TryGetCircle(out circle, RhinoMath.ZeroTolerance);
        public bool TryGetCircle(out Circle circle, double tolerance)
        {
            circle = Circle.Unset; if (!IsClosed || !TryGetArc(out Arc a, tolerance)) return false;
            circle = new Circle(a.Plane, a.Radius); return true;
        }
        public bool IsCircle() => TryGetCircle(out Circle _);
        public bool IsCircle(double tolerance) => TryGetCircle(out Circle _, tolerance);

        // polyline approximation: spans cut until chord, angle and length limits hold
        public PolylineCurve ToPolyline(double tolerance, double angleTolerance, double minimumLength, double maximumLength)
            => ToPolyline(0, 0, angleTolerance, 0, 0, tolerance, minimumLength, maximumLength, true);
        public PolylineCurve ToPolyline(int mainSegmentCount, int subSegmentCount, double maxAngleRadians, double maxChordLengthRatio, double maxAspectRatio,
            double tolerance, double minEdgeLength, double maxEdgeLength, bool keepStartPoint)
        {
            // subSegmentCount, maxChordLengthRatio, maxAspectRatio and keepStartPoint are never
            // read in this stub, unlike RhinoCommon, which applies each of them to the polyline it
            // builds.
            if (TryGetPolyline(out Polyline pl)) return new PolylineCurve(pl);
            if (tolerance <= 0 && maxAngleRadians <= 0 && maxEdgeLength <= 0) tolerance = 0.01 * GetBoundingBox(false).Diagonal.Length;
            var pts = new Polyline { PointAtStart }; var b = Breaks;
            int n = Math.Max(1, mainSegmentCount / Math.Max(1, b.Length - 1));
            for (int i = 0; i + 1 < b.Length; i++) for (int j = 0; j < n; j++) Cut(b[i] + (b[i + 1] - b[i]) * j / n, b[i] + (b[i + 1] - b[i]) * (j + 1) / n, pts, tolerance, maxAngleRadians, minEdgeLength, maxEdgeLength, 0);
            return new PolylineCurve(pts);
        }
        void Cut(double a, double b, Polyline pts, double tol, double ang, double minLen, double maxLen, int depth)
        {
            Point3d pa = PointAt(a), pb = PointAt(b), pm = PointAt(0.5 * (a + b)); double len = pa.DistanceTo(pb);
            bool split = depth < 12 && len > minLen && ((tol > 0 && new Line(pa, pb).DistanceTo(pm, true) > tol)
                || (ang > 0 && Vector3d.VectorAngle(TangentAt(a), TangentAt(b)) > ang) || (maxLen > 0 && len > maxLen) || depth < 1 && IsClosedSpan(pa, pb));
            if (split) { Cut(a, 0.5 * (a + b), pts, tol, ang, minLen, maxLen, depth + 1); Cut(0.5 * (a + b), b, pts, tol, ang, minLen, maxLen, depth + 1); }
            else pts.Add(pb);
        }
        static bool IsClosedSpan(Point3d a, Point3d b) => a.DistanceTo(b) <= RhinoMath.ZeroTolerance;

        // offsets: real for lines, arcs and planar polylines; freeform offsets are kernel work and fail with null
        public Curve[] Offset(Plane plane, double distance, double tolerance, CurveOffsetCornerStyle cornerStyle)
        {
            if (this is ArcCurve ac)
            {
                var a = ac.Arc; double r = a.Radius + (a.Plane.ZAxis * plane.ZAxis >= 0 ? distance : -distance);
                if (r <= 0) return null; a.Radius = r; return new Curve[] { ac.IsCompleteCircle ? new ArcCurve(new Circle(a.Plane, r)) : new ArcCurve(a) };
            }
            if (!TryGetPolyline(out Polyline pl)) return null;
            var r2 = OffsetPolyline(pl, plane, distance, cornerStyle); return r2 == null ? null : new[] { r2 };
        }
        public Curve[] Offset(Point3d directionPoint, Vector3d normal, double distance, double tolerance, CurveOffsetCornerStyle cornerStyle)
        {
            var pl = new Plane(PointAtStart, normal); ClosestPoint(directionPoint, out double t);
            var side = Vector3d.CrossProduct(TangentAt(t), pl.ZAxis) * (directionPoint - PointAt(t));
            return Offset(pl, side >= 0 ? distance : -distance, tolerance, cornerStyle);
        }
        // each segment moves to its right (tangent x normal); neighbours meet at their line intersection,
        // or are joined by an arc (Round) or a straight cut (Chamfer) where they part
        static Curve OffsetPolyline(Polyline pl, Plane plane, double d, CurveOffsetCornerStyle style)
        {
            var pts = new List<Point3d>(pl); for (int i = pts.Count - 1; i > 0; i--) if (pts[i].DistanceTo(pts[i - 1]) <= RhinoMath.ZeroTolerance) pts.RemoveAt(i);
            if (pts.Count < 2) return null;
            bool closed = pts.Count > 3 && pts[0].DistanceTo(pts[pts.Count - 1]) <= RhinoMath.ZeroTolerance;
            var segs = new List<Line>();
            for (int i = 0; i + 1 < pts.Count; i++)
            {
                var dir = pts[i + 1] - pts[i]; var n = Vector3d.CrossProduct(dir, plane.ZAxis); if (!n.Unitize()) return null;
                segs.Add(new Line(pts[i] + n * d, pts[i + 1] + n * d));
            }
            var pc = new PolyCurve(); var outPts = new Polyline(); bool plain = true;
            int m = segs.Count; var starts = segs.Select(s => s.From).ToArray(); var ends = segs.Select(s => s.To).ToArray();
            var joins = new List<Curve>[m];
            for (int i = 0; i < m; i++)
            {
                if (i == m - 1 && !closed) break;
                int j = (i + 1) % m; Line a = segs[i], b = segs[j];
                bool parting = Vector3d.CrossProduct(a.Direction, b.Direction) * plane.ZAxis * d > 0;
                if (parting && style == CurveOffsetCornerStyle.Round)
                {
                    var arc = new Arc(a.To, a.Direction, b.From); if (arc.IsValid) { joins[i] = new List<Curve> { new ArcCurve(arc) }; plain = false; continue; }
                }
                if (parting && style == CurveOffsetCornerStyle.Chamfer) { joins[i] = new List<Curve> { new LineCurve(a.To, b.From) }; plain = false; continue; }
                if (Intersect.Intersection.LineLine(a, b, out double ta, out double tb)) { ends[i] = a.PointAt(ta); starts[j] = b.PointAt(tb); }
            }
            for (int i = 0; i < m; i++) { pc.Append(new LineCurve(starts[i], ends[i])); if (joins[i] != null) foreach (var c in joins[i]) pc.Append(c); }
            if (!plain) return pc;
            outPts.Add(starts[0]); for (int i = 0; i < m; i++) outPts.Add(ends[i]);
            if (closed) outPts[outPts.Count - 1] = starts[0];
            return new PolylineCurve(outPts);
        }

        // straight extensions along the end tangents; arc styles extend arcs along their circle;
        // arc and smooth extensions of freeform curves are kernel work and fail with null
        public Curve Extend(CurveEnd side, double length, CurveExtensionStyle style)
        {
            if (length <= 0) return null;
            if (this is ArcCurve ac && style != CurveExtensionStyle.Line)
            {
                var a = ac.Arc; double da = length / a.Radius;
                var dom = new Interval(a.AngleDomain.T0 - (side != CurveEnd.End ? da : 0), a.AngleDomain.T1 + (side != CurveEnd.Start ? da : 0));
                if (dom.Length > 2 * Math.PI) return null; a.AngleDomain = dom; return new ArcCurve(a);
            }
            if (style != CurveExtensionStyle.Line && !(this is LineCurve) && !(this is PolylineCurve)) return null;
            if (this is LineCurve lc) { var l = lc.Line; l.Extend(side != CurveEnd.End ? length : 0, side != CurveEnd.Start ? length : 0); return new LineCurve(l); }
            if (this is PolylineCurve pc)
            {
                var p = new Polyline(pc.ToPolyline());
                if (side != CurveEnd.End) { var l = new Line(p[1], p[0]); l.Extend(0, length); p[0] = l.To; }
                if (side != CurveEnd.Start) { var l = new Line(p[p.Count - 2], p[p.Count - 1]); l.Extend(0, length); p[p.Count - 1] = l.To; }
                return new PolylineCurve(p);
            }
            var r = new PolyCurve();
            if (side != CurveEnd.End) r.Append(new LineCurve(PointAtStart - TangentAtStart * length, PointAtStart));
            r.Append(DuplicateCurve());
            if (side != CurveEnd.Start) r.Append(new LineCurve(PointAtEnd, PointAtEnd + TangentAtEnd * length));
            return r;
        }

        /// <summary>
        /// Unless a curve type overrides it, this always fails and leaves the curve unchanged.
        /// RhinoCommon moves the seam of a closed curve to t and returns true on success.
        /// </summary>
        public virtual bool ChangeClosedCurveSeam(double t) => false;

        // joining: chains end to end within tolerance, reversing pieces unless the direction is kept
        public static Curve[] JoinCurves(IEnumerable<Curve> inputCurves) => JoinCurves(inputCurves, 1e-6, false);
        public static Curve[] JoinCurves(IEnumerable<Curve> inputCurves, double joinTolerance) => JoinCurves(inputCurves, joinTolerance, false);
        public static Curve[] JoinCurves(IEnumerable<Curve> inputCurves, double joinTolerance, bool preserveDirection)
        {
            var pool = inputCurves.Where(c => c != null).Select(c => c.DuplicateCurve()).ToList(); var result = new List<Curve>();
            double tol = Math.Max(joinTolerance, RhinoMath.ZeroTolerance);
            while (pool.Count > 0)
            {
                var chain = new List<Curve> { pool[0] }; pool.RemoveAt(0); bool grown = true;
                while (grown && !(chain.Count > 1 && chain[0].PointAtStart.DistanceTo(chain[chain.Count - 1].PointAtEnd) <= tol))
                {
                    grown = false;
                    for (int i = 0; i < pool.Count && !grown; i++)
                    {
                        Curve c = pool[i]; Point3d s = chain[0].PointAtStart, e = chain[chain.Count - 1].PointAtEnd;
                        if (c.PointAtStart.DistanceTo(e) <= tol) { chain.Add(c); grown = true; }
                        else if (c.PointAtEnd.DistanceTo(s) <= tol) { chain.Insert(0, c); grown = true; }
                        else if (!preserveDirection && c.PointAtEnd.DistanceTo(e) <= tol) { c.Reverse(); chain.Add(c); grown = true; }
                        else if (!preserveDirection && c.PointAtStart.DistanceTo(s) <= tol) { c.Reverse(); chain.Insert(0, c); grown = true; }
                        if (grown) pool.RemoveAt(i);
                    }
                }
                if (chain.Count == 1) { result.Add(chain[0]); continue; }
                var pc = new PolyCurve(); foreach (var c in chain) pc.Append(c); result.Add(pc);
            }
            return result.ToArray();
        }

        // global interpolation (chord, square root chord or uniform parameters, averaged knots);
        // periodic styles close the curve through the first point with a matching tangent at the seam
        public static Curve CreateInterpolatedCurve(IEnumerable<Point3d> points, int degree) => CreateInterpolatedCurve(points, degree, CurveKnotStyle.Uniform);
        public static Curve CreateInterpolatedCurve(IEnumerable<Point3d> points, int degree, CurveKnotStyle knots) => CreateInterpolatedCurve(points, degree, knots, Vector3d.Unset, Vector3d.Unset);
        public static Curve CreateInterpolatedCurve(IEnumerable<Point3d> points, int degree, CurveKnotStyle knots, Vector3d startTangent, Vector3d endTangent)
        {
            var q = points?.ToList(); if (q == null) return null;
            for (int i = q.Count - 1; i > 0; i--) if (q[i].DistanceTo(q[i - 1]) <= RhinoMath.ZeroTolerance) q.RemoveAt(i);
            if (q.Count < 2 || degree < 1) return null;
            bool periodic = knots >= CurveKnotStyle.UniformPeriodic;
            if (periodic)
            {
                if (q.Count < 3) return null;
                if (q[0].DistanceTo(q[q.Count - 1]) > RhinoMath.ZeroTolerance) q.Add(q[0]);
                startTangent = endTangent = q[1] - q[q.Count - 2];
            }
            var u = new double[q.Count];
            for (int i = 1; i < q.Count; i++)
            {
                double d = q[i].DistanceTo(q[i - 1]);
                u[i] = u[i - 1] + (knots == CurveKnotStyle.Uniform || knots == CurveKnotStyle.UniformPeriodic ? 1 : knots == CurveKnotStyle.Chord || knots == CurveKnotStyle.ChordPeriodic ? d : Math.Sqrt(d));
            }
            bool tan = startTangent.IsValid && endTangent.IsValid && !startTangent.IsZero && !endTangent.IsZero;
            int p = Math.Min(degree, q.Count - 1 + (tan ? 2 : 0)); int n = q.Count + (tan ? 2 : 0);
            if (p == 1 && !tan) return NurbsCurve.Create(false, 1, q) is NurbsCurve lin ? lin.WithKnots(u) : null;
            var U = NurbsCurve.AveragedKnots(u, p, n);
            var rows = new List<double[]>(); var rhs = new List<Vector3d>();
            for (int k = 0; k < q.Count; k++)
            {
                rows.Add(Enumerable.Range(0, n).Select(i => NurbsCurve.Basis(U, i, p, u[k], 0)).ToArray()); rhs.Add((Vector3d)q[k]);
                if (tan && (k == 0 || k == q.Count - 1))
                {
                    var tv = k == 0 ? startTangent : endTangent; tv.Unitize();
                    // speed of a chord length parameterisation
                    rows.Add(Enumerable.Range(0, n).Select(i => NurbsCurve.Basis(U, i, p, u[k], 1)).ToArray());
                    rhs.Add(tv * ((u[q.Count - 1] - u[0]) > 0 ? q.Zip(q.Skip(1), (a, b) => a.DistanceTo(b)).Sum() / (u[q.Count - 1] - u[0]) : 1));
                }
            }
            var cps = NurbsCurve.Solve(rows, rhs); if (cps == null) return null;
            var r = new NurbsCurve(3, false, p + 1, n); for (int i = 0; i < n; i++) r.Points[i] = new ControlPoint((Point3d)cps[i]);
            for (int i = 0; i < r.Knots.Count; i++) r.Knots[i] = U[i + 1];
            return r;
        }
        public static Curve CreateControlPointCurve(IEnumerable<Point3d> points, int degree) => NurbsCurve.Create(false, degree, points);

        // blend from the end of A to the start of B: a line, a cubic matching tangents or a quintic matching curvature
        public static Curve CreateBlendCurve(Curve curveA, Curve curveB, BlendContinuity continuity, double bulgeA, double bulgeB)
        {
            Point3d p0 = curveA.PointAtEnd, p1 = curveB.PointAtStart; double d = p0.DistanceTo(p1);
            if (continuity == BlendContinuity.Position) return d <= RhinoMath.ZeroTolerance ? null : new LineCurve(p0, p1);
            if (d <= RhinoMath.ZeroTolerance) d = Math.Max(curveA.GetLength(), curveB.GetLength()) * 0.5;
            int deg = continuity == BlendContinuity.Tangency ? 3 : 5;
            Vector3d ta = curveA.TangentAtEnd * bulgeA * d, tb = curveB.TangentAtStart * bulgeB * d;
            var c = new Point3d[deg + 1]; c[0] = p0; c[deg] = p1; c[1] = p0 + ta / deg; c[deg - 1] = p1 - tb / deg;
            if (deg == 5)
            {
                Vector3d ka = curveA.CurvatureAt(curveA.Domain.T1) * (ta * ta), kb = curveB.CurvatureAt(curveB.Domain.T0) * (tb * tb);
                c[2] = c[1] + (c[1] - c[0]) + ka / 20; c[3] = c[4] + (c[4] - c[5]) + kb / 20;
            }
            return NurbsCurve.Create(false, deg, c);
        }

        // fillet of radius r between two coplanar curves near the given parameters, by Newton on the
        // centre condition C0(t0) + r n0 = C1(t1) + r n1 with n the in-plane normals towards the corner
        public static bool GetFilletPoints(Curve curve0, Curve curve1, double radius, double t0Base, double t1Base, out double t0, out double t1, out Plane filletPlane)
        {
            t0 = t0Base; t1 = t1Base; filletPlane = Plane.Unset;
            Vector3d a = curve0.TangentAt(t0), b = curve1.TangentAt(t1), z = Vector3d.CrossProduct(a, b);
            if (!z.Unitize() || radius <= 0) return false;
            double s0 = 1, s1 = 1;
            // side signs: the centre lies on the inner side of both curves at the corner
            var corner = 0.5 * (curve0.PointAt(t0) + curve1.PointAt(t1));
            Vector3d Cen(Curve c, double t, double s) => (Vector3d)c.PointAt(t) + Vector3d.CrossProduct(z, c.TangentAt(t)) * (s * radius);
            var g = -(a) + b; s0 = Vector3d.CrossProduct(z, a) * g >= 0 ? 1 : -1; s1 = Vector3d.CrossProduct(z, b) * g >= 0 ? 1 : -1;
            for (int it = 0; it < 60; it++)
            {
                var f = Cen(curve0, t0, s0) - Cen(curve1, t1, s1); if (f.Length < 1e-11 * Math.Max(1, radius)) break;
                double h0 = 1e-7 * Math.Max(1, curve0.Domain.Length), h1 = 1e-7 * Math.Max(1, curve1.Domain.Length);
                var j0 = (Cen(curve0, t0 + h0, s0) - Cen(curve0, t0 - h0, s0)) / (2 * h0); var j1 = -(Cen(curve1, t1 + h1, s1) - Cen(curve1, t1 - h1, s1)) / (2 * h1);
                double a11 = j0 * j0, a12 = j0 * j1, a22 = j1 * j1, b1 = -(j0 * f), b2 = -(j1 * f), det = a11 * a22 - a12 * a12;
                if (Math.Abs(det) < 1e-300) return false;
                t0 = RhinoMath.Clamp(t0 + (b1 * a22 - b2 * a12) / det, curve0.Domain.Min, curve0.Domain.Max);
                t1 = RhinoMath.Clamp(t1 + (a11 * b2 - a12 * b1) / det, curve1.Domain.Min, curve1.Domain.Max);
            }
            var cen = (Point3d)Cen(curve0, t0, s0); if (cen.DistanceTo((Point3d)Cen(curve1, t1, s1)) > 1e-6 * Math.Max(1, radius)) return false;
            filletPlane = new Plane(cen, curve0.PointAt(t0) - cen, curve1.PointAt(t1) - cen); return filletPlane.IsValid;
        }

        // least squares refit with pointCount control points of the given degree over arc length samples
        public NurbsCurve Rebuild(int pointCount, int degree, bool preserveTangents)
        {
            // preserveTangents is never read in this stub. Only the end points are held, by heavy
            // weights, whereas RhinoCommon keeps the end tangent directions when it is true.
            if (pointCount < degree + 1 || degree < 1) return null;
            int m = Math.Max(4 * pointCount, 32); var len = GetLength(); var u = new double[m]; var q = new Point3d[m];
            for (int k = 0; k < m; k++) { u[k] = (double)k / (m - 1); q[k] = k == 0 ? PointAtStart : k == m - 1 ? PointAtEnd : PointAtNormalizedLength(u[k]); }
            var U = NurbsCurve.AveragedKnots(u, degree, pointCount);
            var rows = new List<double[]>(); var rhs = new List<Vector3d>();
            for (int k = 0; k < m; k++) { rows.Add(Enumerable.Range(0, pointCount).Select(i => NurbsCurve.Basis(U, i, degree, u[k], 0)).ToArray()); rhs.Add((Vector3d)q[k]); }
            // normal equations with the ends held by heavy weights
            var A = new List<double[]>(); var B = new List<Vector3d>();
            for (int i = 0; i < pointCount; i++)
            {
                var row = new double[pointCount]; var rb = Vector3d.Zero;
                for (int k = 0; k < m; k++) { double w = (k == 0 || k == m - 1) ? 1e6 : 1; for (int j = 0; j < pointCount; j++) row[j] += w * rows[k][i] * rows[k][j]; rb += w * rows[k][i] * rhs[k]; }
                A.Add(row); B.Add(rb);
            }
            var cps = NurbsCurve.Solve(A, B); if (cps == null) return null;
            var r = new NurbsCurve(3, false, degree + 1, pointCount); for (int i = 0; i < pointCount; i++) r.Points[i] = new ControlPoint((Point3d)cps[i]);
            for (int i = 0; i < r.Knots.Count; i++) r.Knots[i] = Domain.ParameterAt(U[i + 1]);
            return r;
        }
        // fitting within a tolerance is kernel work: fails with null
        public Curve Fit(int degree, double fitTolerance, double angleTolerance) => null;
        // merges collinear polyline segments; other simplifications are kernel work (null: nothing done)
        public Curve Simplify(CurveSimplifyOptions options, double distanceTolerance, double angleToleranceRadians)
        {
            // options and angleToleranceRadians are never read in this stub. Non-polyline curves
            // always give null, while RhinoCommon also simplifies other curve types according to
            // those options.
            if (!TryGetPolyline(out Polyline pl)) return null;
            int n = pl.Count; pl.ReduceSegments(distanceTolerance);
            if (pl.Count == n) return null;
            return pl.Count == 2 ? (Curve)new LineCurve(pl[0], pl[1]) : new PolylineCurve(pl);
        }
    }
}
