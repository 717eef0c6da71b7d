// Stand-in for the geometry library: Surface (shared evaluation from each type's point evaluator), PlaneSurface and NurbsSurface.
using System;
using System.Collections.Generic;
using System.Linq;
using Rhino.Geometry.Collections;
namespace Rhino.Geometry
{
    public enum PointFaceRelation { Exterior = 0, Interior = 1, Boundary = 2 }

    public abstract partial class Surface : GeometryBase
    {
        public abstract Interval Domain(int direction);
        public abstract Point3d PointAt(double u, double v);
        // first partial derivatives by central differences inside the domain
        internal void Partials(double u, double v, out Vector3d su, out Vector3d sv)
        {
            Interval a = Domain(0), b = Domain(1); double hu = 1e-6 * Math.Max(1, a.Length), hv = 1e-6 * Math.Max(1, b.Length);
            double u0 = Math.Max(a.Min, u - hu), u1 = Math.Min(a.Max, u + hu), v0 = Math.Max(b.Min, v - hv), v1 = Math.Min(b.Max, v + hv);
            su = (PointAt(u1, v) - PointAt(u0, v)) / (u1 - u0); sv = (PointAt(u, v1) - PointAt(u, v0)) / (v1 - v0);
        }
        public virtual Vector3d NormalAt(double u, double v) { Partials(u, v, out var su, out var sv); var n = Vector3d.CrossProduct(su, sv); n.Unitize(); return n; }
        public bool FrameAt(double u, double v, out Plane frame)
        {
            Partials(u, v, out var su, out var sv); frame = new Plane(PointAt(u, v), su, sv); return frame.IsValid;
        }
        // samples on a grid, then Newton steps on the two tangency conditions
        public bool ClosestPoint(Point3d testPoint, out double u, out double v)
        {
            Interval a = Domain(0), b = Domain(1); u = a.T0; v = b.T0; double best = double.MaxValue;
            for (int i = 0; i <= 24; i++) for (int j = 0; j <= 24; j++)
                { double s = a.ParameterAt(i / 24.0), t = b.ParameterAt(j / 24.0), d = PointAt(s, t).DistanceToSquared(testPoint); if (d < best) { best = d; u = s; v = t; } }
            for (int k = 0; k < 40; k++)
            {
                Partials(u, v, out var su, out var sv); var e = testPoint - PointAt(u, v);
                double a11 = su * su, a12 = su * sv, a22 = sv * sv, b1 = su * e, b2 = sv * e, det = a11 * a22 - a12 * a12;
                if (Math.Abs(det) < 1e-300) break;
                double nu = RhinoMath.Clamp(u + (b1 * a22 - b2 * a12) / det, a.Min, a.Max), nv = RhinoMath.Clamp(v + (a11 * b2 - a12 * b1) / det, b.Min, b.Max);
                if (PointAt(nu, nv).DistanceToSquared(testPoint) > PointAt(u, v).DistanceToSquared(testPoint)) break;
                bool done = Math.Abs(nu - u) + Math.Abs(nv - v) < 1e-14; u = nu; v = nv; if (done) break;
            }
            return true;
        }
        public Point3d ClosestPoint(Point3d testPoint) { ClosestPoint(testPoint, out double u, out double v); return PointAt(u, v); }
        // the curve at constant parameter c in the other direction, fitted through samples
        public Curve IsoCurve(int direction, double constantParameter)
        {
            var d = Domain(direction == 0 ? 0 : 1); var pts = new List<Point3d>();
            for (int i = 0; i <= 32; i++) { double s = d.ParameterAt(i / 32.0); pts.Add(direction == 0 ? PointAt(s, constantParameter) : PointAt(constantParameter, s)); }
            if (new PolylineCurve(pts).IsLinear(1e-9)) return new LineCurve(pts[0], pts[32]);
            var c = Curve.CreateInterpolatedCurve(pts, 3, CurveKnotStyle.Uniform); if (c != null) c.Domain = d; return c;
        }
        /// <summary>
        /// The accurate flag is ignored in this stub, and the box only joins a 17 by 17 grid of
        /// samples, so a bulge between samples can stick out of it. RhinoCommon's box always
        /// encloses the surface, with a looser control-point box when accurate is false.
        /// </summary>
        public override BoundingBox GetBoundingBox(bool accurate)
        {
            Interval a = Domain(0), b = Domain(1); var box = BoundingBox.Empty;
            for (int i = 0; i <= 16; i++) for (int j = 0; j <= 16; j++) box.Union(PointAt(a.ParameterAt(i / 16.0), b.ParameterAt(j / 16.0)));
            return box;
        }
        public Surface DuplicateSurface() => (Surface)Duplicate();
        /// <summary>
        /// Any surface type without its own override gets null here, such as a surface of
        /// revolution. RhinoCommon converts most surface types to a NURBS form instead.
        /// </summary>
        public virtual NurbsSurface ToNurbsSurface() => null;
        public virtual Brep ToBrep() => Brep.CreateFromSurface(this);
        // curves on surfaces and geodesics are kernel work: they fail
        public Curve InterpolatedCurveOnSurfaceUV(IEnumerable<Point2d> points, double tolerance) => null;
        public Curve ShortPath(Point2d start, Point2d end, double tolerance) => null;
        public Curve[] TrimAwareIsoCurve(int direction, double constantParameter) { var c = IsoCurve(direction, constantParameter); return c == null ? new Curve[0] : new[] { c }; }
    }

    public partial class PlaneSurface : Surface
    {
        Plane m_plane; Interval m_x, m_y;
        public PlaneSurface(Plane plane, Interval xExtents, Interval yExtents) { m_plane = plane; m_x = xExtents; m_y = yExtents; }
        public Plane Plane => m_plane;
        public override bool IsValid => m_plane.IsValid && m_x.IsIncreasing && m_y.IsIncreasing;
        public override Interval Domain(int direction) => direction == 0 ? m_x : m_y;
        public override Point3d PointAt(double u, double v) => m_plane.PointAt(u, v);
        public override Vector3d NormalAt(double u, double v) => m_plane.ZAxis;
        public override bool Transform(Transform xform)
        {
            var o = m_plane.Origin; var p = m_plane; if (!p.Transform(xform)) return false;
            Point3d px = o + m_plane.XAxis, py = o + m_plane.YAxis; px.Transform(xform); py.Transform(xform);
            double sx = px.DistanceTo(p.Origin), sy = py.DistanceTo(p.Origin); m_plane = p; m_x = m_x * sx; m_y = m_y * sy; return true;
        }
        public override GeometryBase Duplicate() => new PlaneSurface(m_plane, m_x, m_y);
        public override NurbsSurface ToNurbsSurface() => Rebuild(1, 1, 2, 2);
        // a plane is exact at any degree: control points evenly on the plane
        public NurbsSurface Rebuild(int uDegree, int vDegree, int uPointCount, int vPointCount)
        {
            if (uPointCount <= uDegree || vPointCount <= vDegree) return null;
            var s = new NurbsSurface(uDegree, vDegree, uPointCount, vPointCount);
            for (int i = 0; i < uPointCount; i++) for (int j = 0; j < vPointCount; j++)
                s.Points.SetControlPoint(i, j, new ControlPoint(PointAt(m_x.ParameterAt((double)i / (uPointCount - 1)), m_y.ParameterAt((double)j / (vPointCount - 1)))));
            s.KnotsU.Uniform(uDegree, uPointCount, m_x); s.KnotsV.Uniform(vDegree, vPointCount, m_y);
            return s;
        }
    }

    public partial class NurbsSurface : Surface
    {
        int m_du, m_dv;
        public NurbsSurface(int uDegree, int vDegree, int uPointCount, int vPointCount)
        {
            m_du = uDegree; m_dv = vDegree; Points = new NurbsSurfacePointList(uPointCount, vPointCount);
            KnotsU = new NurbsSurfaceKnotList(uPointCount + uDegree - 1); KnotsV = new NurbsSurfaceKnotList(vPointCount + vDegree - 1);
        }
        public NurbsSurfacePointList Points { get; }
        public NurbsSurfaceKnotList KnotsU { get; }
        public NurbsSurfaceKnotList KnotsV { get; }
        public int Degree(int direction) => direction == 0 ? m_du : m_dv;
        public override bool IsValid => Points.CountU > m_du && Points.CountV > m_dv && Domain(0).IsIncreasing && Domain(1).IsIncreasing;
        public override Interval Domain(int direction)
        {
            var k = direction == 0 ? KnotsU : KnotsV; int p = Degree(direction), n = direction == 0 ? Points.CountU : Points.CountV;
            return new Interval(k[p - 1], k[n - 1]);
        }
        static double[] Full(NurbsSurfaceKnotList k) { var u = new double[k.Count + 2]; for (int i = 0; i < k.Count; i++) u[i + 1] = k[i]; u[0] = k[0]; u[u.Length - 1] = k[k.Count - 1]; return u; }
        public override Point3d PointAt(double u, double v)
        {
            Interval a = Domain(0), b = Domain(1); u = RhinoMath.Clamp(u, a.Min, a.Max); v = RhinoMath.Clamp(v, b.Min, b.Max);
            double[] U = Full(KnotsU), V = Full(KnotsV); var bu = new double[Points.CountU]; var bv = new double[Points.CountV];
            for (int i = 0; i < bu.Length; i++) bu[i] = NurbsCurve.Basis(U, i, m_du, u, 0);
            for (int j = 0; j < bv.Length; j++) bv[j] = NurbsCurve.Basis(V, j, m_dv, v, 0);
            var s = Vector3d.Zero; double w = 0;
            for (int i = 0; i < bu.Length; i++) if (bu[i] != 0) for (int j = 0; j < bv.Length; j++) if (bv[j] != 0)
                { var c = Points.GetControlPoint(i, j); double f = bu[i] * bv[j] * c.Weight; s += (Vector3d)c.Location * f; w += f; }
            return (Point3d)(s / w);
        }
        public override bool Transform(Transform xform)
        {
            for (int i = 0; i < Points.CountU; i++) for (int j = 0; j < Points.CountV; j++) { var c = Points.GetControlPoint(i, j); var p = c.Location; p.Transform(xform); c.Location = p; Points.SetControlPoint(i, j, c); }
            return true;
        }
        public override GeometryBase Duplicate()
        {
            var s = new NurbsSurface(m_du, m_dv, Points.CountU, Points.CountV);
            for (int i = 0; i < Points.CountU; i++) for (int j = 0; j < Points.CountV; j++) s.Points.SetControlPoint(i, j, Points.GetControlPoint(i, j));
            for (int i = 0; i < KnotsU.Count; i++) s.KnotsU[i] = KnotsU[i]; for (int i = 0; i < KnotsV.Count; i++) s.KnotsV[i] = KnotsV[i];
            return s;
        }
        public override NurbsSurface ToNurbsSurface() => (NurbsSurface)Duplicate();
        public static NurbsSurface CreateFromCorners(Point3d corner1, Point3d corner2, Point3d corner3, Point3d corner4)
        {
            var s = new NurbsSurface(1, 1, 2, 2);
            s.Points.SetControlPoint(0, 0, new ControlPoint(corner1)); s.Points.SetControlPoint(1, 0, new ControlPoint(corner2));
            s.Points.SetControlPoint(1, 1, new ControlPoint(corner3)); s.Points.SetControlPoint(0, 1, new ControlPoint(corner4));
            s.KnotsU[0] = 0; s.KnotsU[1] = 1; s.KnotsV[0] = 0; s.KnotsV[1] = 1; return s;
        }
        // straight lines between the two curves, made compatible (one degree, one domain, merged knots)
        public static NurbsSurface CreateRuledSurface(Curve curveA, Curve curveB)
        {
            var a = curveA?.ToNurbsCurve(); var b = curveB?.ToNurbsCurve(); if (a == null || b == null) return null;
            int p = Math.Max(a.Degree, b.Degree); if (!a.IncreaseDegree(p) || !b.IncreaseDegree(p)) return null;
            a.Domain = new Interval(0, 1); b.Domain = new Interval(0, 1);
            foreach (var k in a.Knots.Distinct().ToList()) b.InsertKnot(k, Math.Max(0, a.Knots.Count(x => x == k) - b.Knots.Count(x => x == k)));
            foreach (var k in b.Knots.Distinct().ToList()) a.InsertKnot(k, Math.Max(0, b.Knots.Count(x => x == k) - a.Knots.Count(x => x == k)));
            if (a.Points.Count != b.Points.Count) return null;
            var s = new NurbsSurface(p, 1, a.Points.Count, 2);
            for (int i = 0; i < a.Points.Count; i++) { s.Points.SetControlPoint(i, 0, a.Points[i]); s.Points.SetControlPoint(i, 1, b.Points[i]); }
            for (int i = 0; i < a.Knots.Count; i++) s.KnotsU[i] = a.Knots[i]; s.KnotsV[0] = 0; s.KnotsV[1] = 1;
            return s;
        }
        // refitting a freeform surface is kernel work: fails with null
        public NurbsSurface Rebuild(int uDegree, int vDegree, int uPointCount, int vPointCount) => null;
    }
}

namespace Rhino.Geometry.Collections
{
    public partial class NurbsSurfacePointList
    {
        readonly ControlPoint[,] m_cp;
        internal NurbsSurfacePointList(int countU, int countV) { m_cp = new ControlPoint[countU, countV]; for (int i = 0; i < countU; i++) for (int j = 0; j < countV; j++) m_cp[i, j] = new ControlPoint(Point3d.Origin); }
        public int CountU => m_cp.GetLength(0);
        public int CountV => m_cp.GetLength(1);
        public int Count => m_cp.Length;
        public ControlPoint GetControlPoint(int u, int v) => m_cp[u, v];
        public bool SetControlPoint(int u, int v, ControlPoint cp) { m_cp[u, v] = cp; return true; }
        public bool SetControlPoint(int u, int v, Point3d point) => SetControlPoint(u, v, new ControlPoint(point));
    }

    public partial class NurbsSurfaceKnotList
    {
        readonly double[] m_k;
        internal NurbsSurfaceKnotList(int count) { m_k = new double[Math.Max(0, count)]; }
        public int Count => m_k.Length;
        public double this[int index] { get => m_k[index]; set => m_k[index] = value; }
        internal void Uniform(int p, int n, Interval d) { for (int i = 0; i < m_k.Length; i++) m_k[i] = d.ParameterAt(RhinoMath.Clamp(i - (p - 1), 0, n - p) / (double)(n - p)); }
    }
}

namespace Rhino.Geometry
{
    public partial struct Sphere
    {
        // exact rational form: a quarter-arc circle in u times a half circle in v
        public NurbsSurface ToNurbsSurface()
        {
            if (!IsValid) return null; double w = Math.Sqrt(0.5);
            var cu = new[] { (1, 0), (1, 1), (0, 1), (-1, 1), (-1, 0), (-1, -1), (0, -1), (1, -1), (1, 0) }; var sv = new[] { (0, -1), (1, -1), (1, 0), (1, 1), (0, 1) };
            var s = new NurbsSurface(2, 2, 9, 5);
            for (int i = 0; i < 9; i++) for (int j = 0; j < 5; j++)
            {
                var p = m_plane.PointAt(m_radius * cu[i].Item1 * sv[j].Item1, m_radius * cu[i].Item2 * sv[j].Item1, m_radius * sv[j].Item2);
                s.Points.SetControlPoint(i, j, new ControlPoint(p, (i % 2 == 1 ? w : 1) * (j % 2 == 1 ? w : 1)));
            }
            for (int i = 0; i < 10; i++) s.KnotsU[i] = (i / 2) * Math.PI / 2; for (int j = 0; j < 6; j++) s.KnotsV[j] = -Math.PI / 2 + (j / 2) * Math.PI / 2;
            return s;
        }
    }
}
