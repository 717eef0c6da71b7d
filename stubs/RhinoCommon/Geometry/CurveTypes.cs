// Stand-in for the geometry library: line, polyline and arc curves, evaluated exactly.
using System;
using System.Collections.Generic;
using System.Linq;
namespace Rhino.Geometry
{
    public partial class LineCurve : Curve
    {
        Line m_line; Interval m_dom;
        public LineCurve(Line line) : this(line, 0, line.Length) { }
        public LineCurve(Point3d from, Point3d to) : this(new Line(from, to)) { }
        public LineCurve(Line line, double t0, double t1) { m_line = line; m_dom = new Interval(t0, t1); }
        public Line Line { get => m_line; set => m_line = value; }
        public override bool IsValid => m_line.IsValid && m_dom.IsIncreasing;
        public override Interval Domain { get => m_dom; set => m_dom = value; }
        public override int Degree => 1;
        public override bool IsClosed => false;
        internal override Vector3d[] Eval(double t, int n, bool below)
        {
            var r = new Vector3d[n + 1]; r[0] = (Vector3d)m_line.PointAt(m_dom.NormalizedParameterAt(t));
            if (n >= 1) r[1] = m_line.Direction / m_dom.Length;
            return r;
        }
        internal override Curve SubCurve(double t0, double t1) => new LineCurve(new Line(PointAt(t0), PointAt(t1)), t0, t1);
        public override bool Reverse() { m_line.Flip(); m_dom = new Interval(-m_dom.T1, -m_dom.T0); return true; }
        public override bool Transform(Transform xform) => m_line.Transform(xform);
        public override GeometryBase Duplicate() => new LineCurve(m_line, m_dom.T0, m_dom.T1);
        public override BoundingBox GetBoundingBox(bool accurate) => m_line.BoundingBox;
        public override double GetLength() => m_line.Length;
        public override bool TryGetPolyline(out Polyline polyline) { polyline = new Polyline { m_line.From, m_line.To }; return true; }
        public override NurbsCurve ToNurbsCurve() => NurbsCurve.Create(false, 1, new[] { m_line.From, m_line.To }).WithKnots(new[] { m_dom.T0, m_dom.T1 });
    }

    // a polyline with one parameter per vertex
    public partial class PolylineCurve : Curve
    {
        Polyline m_pl; double[] m_t;
        public PolylineCurve() : this(new Point3d[0]) { }
        public PolylineCurve(IEnumerable<Point3d> points) { m_pl = new Polyline(points); m_t = Enumerable.Range(0, m_pl.Count).Select(i => (double)i).ToArray(); }
        PolylineCurve(Polyline pl, double[] t) { m_pl = pl; m_t = t; }
        public int PointCount => m_pl.Count;
        public Point3d Point(int index) => m_pl[index];
        public void SetPoint(int index, Point3d point) => m_pl[index] = point;
        public Polyline ToPolyline() => new Polyline(m_pl);
        public override bool IsValid => m_pl.Count >= 2 && m_pl.IsValid;
        public override Interval Domain
        {
            get => m_pl.Count == 0 ? Interval.Unset : new Interval(m_t[0], m_t[m_t.Length - 1]);
            set { var d = Domain; for (int i = 0; i < m_t.Length; i++) m_t[i] = value.ParameterAt(d.NormalizedParameterAt(m_t[i])); }
        }
        public override int Degree => 1;
        internal override double[] Breaks => (double[])m_t.Clone();
        internal override Vector3d[] Eval(double t, int n, bool below)
        {
            var r = new Vector3d[n + 1]; if (m_pl.Count == 0) { r[0] = (Vector3d)Point3d.Unset; return r; }
            if (m_pl.Count == 1) { r[0] = (Vector3d)m_pl[0]; return r; }
            int i = 0; while (i < m_t.Length - 2 && (below ? t > m_t[i + 1] : t >= m_t[i + 1])) i++;
            double f = (t - m_t[i]) / (m_t[i + 1] - m_t[i]);
            r[0] = (Vector3d)(m_pl[i] + (m_pl[i + 1] - m_pl[i]) * f);
            if (n >= 1) r[1] = (m_pl[i + 1] - m_pl[i]) / (m_t[i + 1] - m_t[i]);
            return r;
        }
        internal override Curve SubCurve(double t0, double t1)
        {
            var pts = new Polyline { PointAt(t0) }; var ts = new List<double> { t0 };
            for (int i = 0; i < m_t.Length; i++) if (m_t[i] > t0 && m_t[i] < t1) { pts.Add(m_pl[i]); ts.Add(m_t[i]); }
            pts.Add(PointAt(t1)); ts.Add(t1);
            return new PolylineCurve(pts, ts.ToArray());
        }
        public override bool Reverse() { m_pl.Reverse(); m_t = Enumerable.Reverse(m_t).Select(x => -x).ToArray(); return true; }
        public override bool Transform(Transform xform) { m_pl.Transform(xform); return true; }
        public override GeometryBase Duplicate() => new PolylineCurve(new Polyline(m_pl), (double[])m_t.Clone());
        public override BoundingBox GetBoundingBox(bool accurate) => m_pl.BoundingBox;
        public override double GetLength() => m_pl.Length;
        /// <summary>
        /// A three-point polyline whose ends meet counts as closed in this stub, while Rhino treats
        /// a polyline curve as closed only from four points up.
        /// </summary>
        public override bool IsClosed => m_pl.Count > 2 && m_pl.First.DistanceTo(m_pl.Last) <= RhinoMath.ZeroTolerance;
        public override bool TryGetPolyline(out Polyline polyline) { polyline = new Polyline(m_pl); return true; }
        public override NurbsCurve ToNurbsCurve() => NurbsCurve.Create(false, 1, m_pl)?.WithKnots(m_t);
        public override bool ChangeClosedCurveSeam(double t)
        {
            if (!IsClosed) return false; var d = Domain; if (t <= d.T0 || t >= d.T1) return true;
            var a = (PolylineCurve)SubCurve(t, d.T1); var b = (PolylineCurve)SubCurve(d.T0, t);
            m_pl = new Polyline(a.m_pl.Concat(b.m_pl.Skip(1))); m_t = a.m_t.Concat(b.m_t.Skip(1).Select(x => x + d.Length)).ToArray(); return true;
        }
    }

    // an arc; the domain maps linearly onto its angles
    public partial class ArcCurve : Curve
    {
        Arc m_arc; Interval m_dom;
        public ArcCurve(Arc arc) : this(arc, arc.AngleDomain.T0, arc.AngleDomain.T1) { }
        public ArcCurve(Arc arc, double t0, double t1) { m_arc = arc; m_dom = new Interval(t0, t1); }
        public ArcCurve(Circle circle) : this(new Arc(circle, 2 * Math.PI)) { }
        public Arc Arc => m_arc;
        public double Radius => m_arc.Radius;
        public double AngleRadians => m_arc.Angle;
        public bool IsCompleteCircle => m_arc.IsCircle;
        public override bool IsValid => m_arc.IsValid && m_dom.IsIncreasing;
        public override Interval Domain { get => m_dom; set => m_dom = value; }
        public override int Degree => 2;
        double Angle(double t) => m_arc.AngleDomain.ParameterAt(m_dom.NormalizedParameterAt(t));
        internal override Vector3d[] Eval(double t, int n, bool below)
        {
            var c = new Circle(m_arc.Plane, m_arc.Radius); double a = Angle(t), k = m_arc.Angle / m_dom.Length, f = 1;
            var r = new Vector3d[n + 1]; r[0] = (Vector3d)c.PointAt(a);
            for (int i = 1; i <= n; i++) { f *= k; r[i] = c.DerivativeAt(i, a) * f; }
            return r;
        }
        internal override Curve SubCurve(double t0, double t1) { var a = m_arc; a.AngleDomain = new Interval(Angle(t0), Angle(t1)); return new ArcCurve(a, t0, t1); }
        public override bool Reverse() { m_arc.Reverse(); m_dom = new Interval(-m_dom.T1, -m_dom.T0); return true; }
        public override bool Transform(Transform xform) => m_arc.Transform(xform);
        public override GeometryBase Duplicate() => new ArcCurve(m_arc, m_dom.T0, m_dom.T1);
        public override BoundingBox GetBoundingBox(bool accurate) => m_arc.BoundingBox();
        public override double GetLength() => m_arc.Length;
        public override bool IsClosed => IsCompleteCircle;
        public override bool TryGetArc(out Arc arc, double tolerance) { arc = m_arc; return true; }
        public override bool ChangeClosedCurveSeam(double t)
        {
            if (!IsCompleteCircle) return false; double a = Angle(t);
            m_arc.AngleDomain = new Interval(a, a + 2 * Math.PI); m_dom = new Interval(t, t + m_dom.Length); return true;
        }
        // rational quadratic pieces of at most a quarter turn
        public override NurbsCurve ToNurbsCurve()
        {
            int n = Math.Max(1, (int)Math.Ceiling(m_arc.Angle / (0.5 * Math.PI) - 1e-9)); double da = m_arc.Angle / n, w = Math.Cos(da / 2);
            var c = new NurbsCurve(3, true, 3, 2 * n + 1); var circle = new Circle(m_arc.Plane, m_arc.Radius);
            for (int i = 0; i <= 2 * n; i++)
            {
                double a = m_arc.AngleDomain.T0 + da * i / 2;
                c.Points[i] = i % 2 == 0 ? new ControlPoint(circle.PointAt(a)) : new ControlPoint(m_arc.Center + (circle.PointAt(a) - m_arc.Center) / w, w);
            }
            for (int i = 0; i < c.Knots.Count; i++) c.Knots[i] = m_dom.ParameterAt((double)(i / 2) / n);
            return c;
        }
    }

    public partial class Polyline
    {
        public NurbsCurve ToNurbsCurve() => new PolylineCurve(this).ToNurbsCurve();
        public PolylineCurve ToPolylineCurve() => new PolylineCurve(this);
    }
}
