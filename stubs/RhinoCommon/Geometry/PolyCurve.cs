// Stand-in for the geometry library: PolyCurve, a chain of curves whose domains follow each other.
using System;
using System.Collections.Generic;
using System.Linq;
namespace Rhino.Geometry
{
    public partial class PolyCurve : Curve
    {
        List<Curve> m_segs = new List<Curve>();
        public PolyCurve() { }
        public int SegmentCount => m_segs.Count;
        public Curve SegmentCurve(int index) => index >= 0 && index < m_segs.Count ? m_segs[index] : null;
        // a copy of the curve goes in, its domain moved to start where the chain ends
        public bool Append(Curve curve)
        {
            // Only a null or invalid curve is refused here, and the copy keeps its own geometry;
            // only its domain is shifted to continue the chain's domain. RhinoCommon's Append also
            // fails when the polycurve is closed, or when the chain already has segments and the
            // new curve is closed. It also matches the new curve's start to the end of the chain,
            // which this stub does not do.
            if (curve == null || !curve.IsValid) return false;
            var c = curve.DuplicateCurve();
            if (m_segs.Count > 0) { var d = c.Domain; double e = m_segs[m_segs.Count - 1].Domain.T1; c.Domain = new Interval(e, e + d.Length); }
            m_segs.Add(c); return true;
        }
        public bool Append(Line line) => Append(new LineCurve(line));
        public bool Append(Arc arc) => Append(new ArcCurve(arc));
        public override bool IsValid => m_segs.Count > 0 && m_segs.All(s => s.IsValid);
        public override Interval Domain
        {
            get => m_segs.Count == 0 ? Interval.Unset : new Interval(m_segs[0].Domain.T0, m_segs[m_segs.Count - 1].Domain.T1);
            set { var d = Domain; foreach (var s in m_segs) { var sd = s.Domain; s.Domain = new Interval(value.ParameterAt(d.NormalizedParameterAt(sd.T0)), value.ParameterAt(d.NormalizedParameterAt(sd.T1))); } }
        }
        public override int Degree => m_segs.Count == 0 ? 0 : m_segs.Max(s => s.Degree);
        internal override double[] Breaks => m_segs.SelectMany(s => s.Breaks).Distinct().OrderBy(x => x).ToArray();
        int SegmentIndex(double t, bool below)
        {
            for (int i = 0; i < m_segs.Count; i++) { var d = m_segs[i].Domain; if (below ? t > d.T0 && t <= d.T1 : t >= d.T0 && t < d.T1) return i; }
            return t <= Domain.T0 ? 0 : m_segs.Count - 1;
        }
        internal override Vector3d[] Eval(double t, int n, bool below)
        {
            // an empty chain evaluates to unset values
            if (m_segs.Count == 0) return Enumerable.Repeat(Vector3d.Unset, n + 1).ToArray();
            return m_segs[SegmentIndex(t, below)].Eval(t, n, below);
        }
        internal override Curve SubCurve(double t0, double t1)
        {
            var r = new PolyCurve();
            foreach (var s in m_segs)
            {
                var d = s.Domain; double a = Math.Max(t0, d.T0), b = Math.Min(t1, d.T1);
                if (b - a > RhinoMath.ZeroTolerance * Math.Max(1, d.Length)) r.m_segs.Add(a == d.T0 && b == d.T1 ? s.DuplicateCurve() : s.SubCurve(a, b));
            }
            return r.m_segs.Count == 1 ? r.m_segs[0] : r;
        }
        public override bool Reverse() { m_segs.Reverse(); foreach (var s in m_segs) s.Reverse(); return true; }
        public override bool Transform(Transform xform) { foreach (var s in m_segs) s.Transform(xform); return true; }
        public override GeometryBase Duplicate() { var r = new PolyCurve(); r.m_segs = m_segs.Select(s => s.DuplicateCurve()).ToList(); return r; }
        public override BoundingBox GetBoundingBox(bool accurate) { var b = BoundingBox.Empty; foreach (var s in m_segs) b.Union(s.GetBoundingBox(accurate)); return b; }
        public override double GetLength() => m_segs.Sum(s => s.GetLength());
        public Curve[] Explode() => m_segs.Select(s => s.DuplicateCurve()).ToArray();
        public bool RemoveNesting()
        {
            if (!m_segs.Any(s => s is PolyCurve)) return false;
            m_segs = m_segs.SelectMany(s => s is PolyCurve pc ? (pc.RemoveNesting() || true ? pc.m_segs : null) : new List<Curve> { s }).ToList(); return true;
        }
        public override bool TryGetPolyline(out Polyline polyline)
        {
            polyline = new Polyline();
            foreach (var s in m_segs) { if (!s.TryGetPolyline(out Polyline p)) { polyline = null; return false; } polyline.AddRange(polyline.Count > 0 ? p.Skip(1) : p); }
            return polyline.Count > 1;
        }
        public override bool ChangeClosedCurveSeam(double t)
        {
            var d = Domain; if (!IsClosed) return false; if (t <= d.T0 || t >= d.T1) return true;
            var a = SubCurve(t, d.T1); var b = SubCurve(d.T0, t); b.Domain = new Interval(d.T1, d.T1 + t - d.T0);
            m_segs = new List<Curve>(); foreach (var c in new[] { a, b }) m_segs.AddRange(c is PolyCurve pc ? pc.m_segs : new List<Curve> { c });
            return true;
        }
        // segments as NURBS raised to one degree and joined (fails with null where a segment can't be raised)
        public override NurbsCurve ToNurbsCurve()
        {
            if (m_segs.Count == 0) return null;
            var parts = m_segs.Select(s => s.ToNurbsCurve()).ToList(); int p = parts.Max(c => c.Degree);
            foreach (var c in parts) if (!c.IncreaseDegree(p)) return null;
            return NurbsCurve.Join(parts);
        }
    }
}
