// Stand-in for the geometry library: Brep as faces (surfaces) sharing edges (curves), built from boxes, surfaces,
// planar outlines and extrusions; the kernel's Brep operations (booleans, splits, joins, fillets, caps) fail.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Rhino.Geometry.Collections;
namespace Rhino.Geometry
{
    public enum BlendType { Fillet = 0, Chamfer = 1, Blend = 2 }
    public enum RailType { DistanceFromEdge = 0, RollingBall = 1, DistanceBetweenRails = 2 }
    public enum Concavity { None = -1, Flat = 0, Concave = 1, Convex = 2 }
    public enum EdgeAdjacency { None = 0, Naked = 1, Interior = 2, NonManifold = 3 }
    public enum ComponentIndexType { InvalidType = 0, BrepVertex = 1, BrepEdge = 2, BrepFace = 3, BrepTrim = 4, BrepLoop = 5, MeshVertex = 11, MeshFace = 13 }

    [Serializable]
    public partial struct ComponentIndex
    {
        public ComponentIndex(ComponentIndexType type, int index) { ComponentIndexType = type; Index = index; }
        public ComponentIndexType ComponentIndexType { get; }
        public int Index { get; }
        public static ComponentIndex Unset => new ComponentIndex(ComponentIndexType.InvalidType, -1);
    }

    public partial class Brep : GeometryBase
    {
        internal readonly List<BrepFace> m_faces = new List<BrepFace>(); internal readonly List<BrepEdge> m_edges = new List<BrepEdge>();
        public Brep() { }
        public BrepFaceList Faces => new BrepFaceList(m_faces);
        public BrepEdgeList Edges => new BrepEdgeList(m_edges);
        /// <summary>
        /// Checks only that there is a face and that every face surface is valid; RhinoCommon's
        /// check also covers the Brep's topology, trims and tolerances.
        /// </summary>
        public override bool IsValid => m_faces.Count > 0 && m_faces.All(f => f.IsValid);
        public bool IsSolid => m_edges.Count > 0 && m_edges.All(e => e.Valence == EdgeAdjacency.Interior);

        // a face and its outer loop; loop curves that match an edge already there share it
        internal BrepFace AddFace(Surface surface, IEnumerable<Curve> loop, Curve outline = null)
        {
            var f = new BrepFace(this, surface, m_faces.Count) { Outline = outline }; m_faces.Add(f);
            foreach (var c in loop)
            {
                if (c == null || c.GetLength() <= RhinoMath.ZeroTolerance) continue;
                Point3d a = c.PointAtStart, b = c.PointAtEnd, m = c.PointAt(c.Domain.Mid); double tol = 1e-9 * Math.Max(1, c.GetLength());
                var e = m_edges.FirstOrDefault(x => x.PointAt(x.Domain.Mid).DistanceTo(m) <= tol &&
                    ((x.PointAtStart.DistanceTo(a) <= tol && x.PointAtEnd.DistanceTo(b) <= tol) || (x.PointAtStart.DistanceTo(b) <= tol && x.PointAtEnd.DistanceTo(a) <= tol)));
                if (e == null) { e = new BrepEdge(this, c.DuplicateCurve(), m_edges.Count); m_edges.Add(e); }
                e.m_faces.Add(f.FaceIndex); f.m_edges.Add(e.EdgeIndex);
            }
            return f;
        }
        static IEnumerable<Curve> Boundary(Surface s)
        {
            Interval u = s.Domain(0), v = s.Domain(1);
            yield return s.IsoCurve(0, v.T0); yield return s.IsoCurve(1, u.T1); yield return s.IsoCurve(0, v.T1); yield return s.IsoCurve(1, u.T0);
        }
        public static Brep CreateFromSurface(Surface surface)
        {
            if (surface == null || !surface.IsValid) return null;
            var b = new Brep(); b.AddFace(surface.DuplicateSurface(), Boundary(surface)); return b;
        }
        public static Brep CreateFromBox(BoundingBox box) => CreateFromBox(new Box(box));
        public static Brep CreateFromBox(Box box) => box.IsValid ? CreateFromCornerPoints(box.GetCorners()) : null;
        // eight corners, bottom then top, counter-clockwise
        public static Brep CreateFromBox(IEnumerable<Point3d> corners) { var c = corners?.ToArray(); return c == null || c.Length != 8 ? null : CreateFromCornerPoints(c); }
        static Brep CreateFromCornerPoints(Point3d[] c)
        {
            var b = new Brep();
            foreach (var q in new[] { new[] { 0, 3, 2, 1 }, new[] { 4, 5, 6, 7 }, new[] { 0, 1, 5, 4 }, new[] { 1, 2, 6, 5 }, new[] { 2, 3, 7, 6 }, new[] { 3, 0, 4, 7 } })
            {
                var s = NurbsSurface.CreateFromCorners(c[q[0]], c[q[1]], c[q[2]], c[q[3]]);
                b.AddFace(s, Enumerable.Range(0, 4).Select(i => (Curve)new LineCurve(c[q[i]], c[q[(i + 1) % 4]])));
            }
            return b;
        }
        // a closed planar curve bounds a plane face (its loop is the curve's segments)
        public static Brep[] CreatePlanarBreps(Curve inputLoop, double tolerance)
        {
            if (inputLoop == null || !inputLoop.IsClosed || !inputLoop.TryGetPlane(out Plane pl, Math.Max(tolerance, RhinoMath.ZeroTolerance))) return null;
            // The face surface is the whole untrimmed bounding rectangle of the curve in its
            // plane, with the curve kept only as the face Outline; RhinoCommon trims the face to
            // the curve.
            var bb = inputLoop.GetBoundingBox(pl); var s = new PlaneSurface(pl, new Interval(bb.Min.X, bb.Max.X), new Interval(bb.Min.Y, bb.Max.Y));
            var b = new Brep(); var segs = inputLoop is PolyCurve pc ? pc.Explode() : inputLoop.TryGetPolyline(out Polyline p) ? p.GetSegments().Select(l => (Curve)new LineCurve(l)).ToArray() : new[] { inputLoop };
            b.AddFace(s, segs, inputLoop.DuplicateCurve()); return new[] { b };
        }
        /// <summary>
        /// Each closed curve becomes its own Brep here, so a curve nested inside another is not cut
        /// out as a hole, as RhinoCommon does with nested loops.
        /// </summary>
        public static Brep[] CreatePlanarBreps(IEnumerable<Curve> inputLoops, double tolerance) => inputLoops.SelectMany(c => CreatePlanarBreps(c, tolerance) ?? new Brep[0]).ToArray();
        public void Append(Brep other)
        {
            if (other == null) return; var d = (Brep)other.Duplicate();
            foreach (var f in d.m_faces) AddFace(f.m_srf, f.m_edges.Select(i => d.m_edges[i].m_crv), f.Outline).OrientationIsReversed = f.OrientationIsReversed;
        }
        // kernel work: these fail as the kernel does
        public Brep[] Split(Brep cutter, double intersectionTolerance) => new Brep[0];
        /// <summary>
        /// Always null here, which RhinoCommon returns only when joining fails.
        /// </summary>
        public static Brep[] JoinBreps(IEnumerable<Brep> brepsToJoin, double tolerance) => null;
        /// <summary>
        /// Always zero joins here; RhinoCommon joins coincident naked edges and returns how many it
        /// joined.
        /// </summary>
        public int JoinNakedEdges(double tolerance) => 0;
        /// <summary>
        /// Always null here; RhinoCommon returns a capped copy and null only on failure.
        /// </summary>
        public Brep CapPlanarHoles(double tolerance) => null;
        /// <summary>
        /// Always an empty array here; RhinoCommon returns the filleted Breps when it succeeds.
        /// </summary>
        public static Brep[] CreateFilletEdges(Brep brep, IEnumerable<int> edgeIndices, IEnumerable<double> startRadii, IEnumerable<double> endRadii, BlendType blendType, RailType railType, double tolerance) => new Brep[0];
        // an untrimmed face has no trims to copy; mapping a trim outline onto another surface is kernel work
        public static Brep CopyTrimCurves(BrepFace trimSource, Surface surfaceSource, double tolerance) => trimSource?.Outline == null ? CreateFromSurface(surfaceSource) : null;

        public Point3d ClosestPoint(Point3d testPoint)
            => ClosestPoint(testPoint, out Point3d p, out ComponentIndex _, out double _, out double _, 0, out Vector3d _) ? p : Point3d.Unset;
        /// <summary>
        /// The component index always names a face here, even when the nearest point lies on an
        /// edge; RhinoCommon can report an edge or vertex instead.
        /// </summary>
        public bool ClosestPoint(Point3d testPoint, out Point3d closestPoint, out ComponentIndex ci, out double s, out double t, double maximumDistance, out Vector3d normal)
        {
            closestPoint = Point3d.Unset; ci = ComponentIndex.Unset; s = t = RhinoMath.UnsetValue; normal = Vector3d.Unset; double best = double.MaxValue;
            foreach (var f in m_faces)
            {
                f.ClosestPoint(testPoint, out double u, out double v); var p = f.PointAt(u, v); double d = p.DistanceTo(testPoint);
                if (d < best) { best = d; closestPoint = p; s = u; t = v; normal = f.NormalAt(u, v); ci = new ComponentIndex(ComponentIndexType.BrepFace, f.FaceIndex); }
            }
            return best < double.MaxValue && (maximumDistance <= 0 || best <= maximumDistance);
        }
        // faces and edges within the tolerance of the point (no vertex table here)
        public bool FindCoincidentBrepComponents(Point3d point, double tolerance, out int[] faces, out int[] edges, out int[] vertices)
        {
            faces = m_faces.Where(f => f.ClosestPoint(point).DistanceTo(point) <= tolerance).Select(f => f.FaceIndex).ToArray();
            edges = m_edges.Where(e => e.ClosestPoint(point, out double et) && e.PointAt(et).DistanceTo(point) <= tolerance).Select(e => e.EdgeIndex).ToArray();
            vertices = new int[0]; return faces.Length + edges.Length > 0;
        }
        // ray parity against the faces meshed as grids (solids only)
        public bool IsPointInside(Point3d point, double tolerance, bool strictlyIn)
        {
            if (!IsSolid) return false;
            if (ClosestPoint(point).DistanceTo(point) <= tolerance) return !strictlyIn;
            var m = new Mesh(); m.Append(Mesh.CreateFromBrep(this, MeshingParameters.Coarse)); var dir = new Vector3d(0.5773, 0.5774, 0.5775); int hits = 0;
            foreach (var f in m.Faces)
            {
                var c = f.Corners;
                for (int k = 1; k + 1 < c.Length; k++) if (Intersect.Intersection.RayTriangle(point, dir, m.Vertices[c[0]], m.Vertices[c[k]], m.Vertices[c[k + 1]]) > 0) hits++;
            }
            return hits % 2 == 1;
        }
        public override BoundingBox GetBoundingBox(bool accurate) { var b = BoundingBox.Empty; foreach (var f in m_faces) b.Union(f.GetBoundingBox(accurate)); return b; }
        public override bool Transform(Transform xform)
        {
            foreach (var f in m_faces) { f.m_srf.Transform(xform); f.Outline?.Transform(xform); }
            foreach (var e in m_edges) e.m_crv.Transform(xform); return true;
        }
        public override GeometryBase Duplicate()
        {
            var b = new Brep();
            foreach (var e in m_edges) b.m_edges.Add(new BrepEdge(b, e.m_crv.DuplicateCurve(), e.EdgeIndex) { });
            foreach (var f in m_faces)
            {
                var g = new BrepFace(b, f.m_srf.DuplicateSurface(), f.FaceIndex) { OrientationIsReversed = f.OrientationIsReversed, Outline = f.Outline?.DuplicateCurve() };
                g.m_edges.AddRange(f.m_edges); b.m_faces.Add(g);
            }
            for (int i = 0; i < m_edges.Count; i++) b.m_edges[i].m_faces.AddRange(m_edges[i].m_faces);
            return b;
        }
    }

    public partial class BrepFace : Surface
    {
        readonly Brep m_brep; internal Surface m_srf; internal readonly List<int> m_edges = new List<int>();
        internal Curve Outline { get; set; }
        internal BrepFace(Brep brep, Surface surface, int index) { m_brep = brep; m_srf = surface; FaceIndex = index; }
        public Brep Brep => m_brep;
        public int FaceIndex { get; }
        public bool OrientationIsReversed { get; set; }
        public override bool IsValid => m_srf.IsValid;
        public Surface UnderlyingSurface() => m_srf;
        public override Interval Domain(int direction) => m_srf.Domain(direction);
        public override Point3d PointAt(double u, double v) => m_srf.PointAt(u, v);
        public override Vector3d NormalAt(double u, double v) { var n = m_srf.NormalAt(u, v); return OrientationIsReversed ? -n : n; }
        public override bool Transform(Transform xform) => m_srf.Transform(xform);
        public override GeometryBase Duplicate() => m_srf.Duplicate();
        public override NurbsSurface ToNurbsSurface() => m_srf.ToNurbsSurface();
        public override Brep ToBrep() { var b = new Brep(); b.AddFace(m_srf.DuplicateSurface(), m_edges.Select(i => m_brep.m_edges[i].m_crv), Outline).OrientationIsReversed = OrientationIsReversed; return b; }
        public int[] AdjacentEdges() => m_edges.ToArray();
        public int[] AdjacentFaces() => m_edges.SelectMany(i => m_brep.m_edges[i].m_faces).Where(i => i != FaceIndex).Distinct().ToArray();
        public BrepLoop OuterLoop => new BrepLoop(m_edges.Select(i => new BrepTrim(m_brep.m_edges[i])).ToList());
        // inside the outline where the face has one, else inside the surface domain
        public PointFaceRelation IsPointOnFace(double u, double v)
        {
            Interval a = Domain(0), b = Domain(1); if (!a.IncludesParameter(u) || !b.IncludesParameter(v)) return PointFaceRelation.Exterior;
            if (Outline != null && Outline.TryGetPlane(out Plane pl))
                switch (Outline.Contains(PointAt(u, v), pl, RhinoMath.SqrtEpsilon)) { case PointContainment.Outside: return PointFaceRelation.Exterior; case PointContainment.Coincident: return PointFaceRelation.Boundary; default: return PointFaceRelation.Interior; }
            return a.IncludesParameter(u, true) && b.IncludesParameter(v, true) ? PointFaceRelation.Interior : PointFaceRelation.Boundary;
        }
    }

    public partial class BrepLoop
    {
        internal BrepLoop(List<BrepTrim> trims) { Trims = trims; }
        public List<BrepTrim> Trims { get; }
    }

    public partial class BrepTrim
    {
        internal BrepTrim(BrepEdge edge) { Edge = edge; }
        public BrepEdge Edge { get; }
    }

    // an edge curve and the faces that use it
    public partial class BrepEdge : Curve
    {
        readonly Brep m_brep; internal Curve m_crv; internal readonly List<int> m_faces = new List<int>();
        internal BrepEdge(Brep brep, Curve curve, int index) { m_brep = brep; m_crv = curve; EdgeIndex = index; }
        public Brep Brep => m_brep;
        public int EdgeIndex { get; }
        public EdgeAdjacency Valence => m_faces.Count == 0 ? EdgeAdjacency.None : m_faces.Count == 1 ? EdgeAdjacency.Naked : m_faces.Count == 2 ? EdgeAdjacency.Interior : EdgeAdjacency.NonManifold;
        public int[] AdjacentFaces() => m_faces.ToArray();
        public Curve EdgeCurve => m_crv;
        public override Interval Domain { get => m_crv.Domain; set => m_crv.Domain = value; }
        public override int Degree => m_crv.Degree;
        internal override double[] Breaks => m_crv.Breaks;
        internal override Vector3d[] Eval(double t, int n, bool below) => m_crv.Eval(t, n, below);
        internal override Curve SubCurve(double t0, double t1) => m_crv.SubCurve(t0, t1);
        public override bool Reverse() => false;
        public override NurbsCurve ToNurbsCurve() => m_crv.ToNurbsCurve();
        public override bool Transform(Transform xform) => false;
        public override GeometryBase Duplicate() => m_crv.DuplicateCurve();
        public override bool TryGetPolyline(out Polyline polyline) => m_crv.TryGetPolyline(out polyline);
        // from the two face normals and the direction from the edge into the other face
        public Concavity ConcavityAt(double t, double tolerance)
        {
            if (m_faces.Count != 2) return Concavity.None;
            var p = PointAt(t); var tan = TangentAt(t); var f0 = m_brep.m_faces[m_faces[0]]; var f1 = m_brep.m_faces[m_faces[1]];
            f0.ClosestPoint(p, out double u0, out double v0); var n0 = f0.NormalAt(u0, v0);
            var c1 = f1.PointAt(f1.Domain(0).Mid, f1.Domain(1).Mid) - p; var into1 = c1 - (c1 * tan) * tan;
            if (!into1.Unitize()) return Concavity.None;
            double s = n0 * into1; if (Math.Abs(s) <= Math.Sin(Math.Max(tolerance, 1e-9))) return Concavity.Flat;
            return s > 0 ? Concavity.Concave : Concavity.Convex;
        }
    }

    // a planar profile moved along its plane normal
    public partial class Extrusion : Surface
    {
        Curve m_profile; Vector3d m_path; bool m_cap;
        public static Extrusion Create(Curve planarCurve, double height, bool cap)
        {
            if (planarCurve == null || !planarCurve.TryGetPlane(out Plane pl)) return null;
            return new Extrusion { m_profile = planarCurve.DuplicateCurve(), m_path = pl.ZAxis * height, m_cap = cap && planarCurve.IsClosed };
        }
        public override Interval Domain(int direction) => direction == 0 ? m_profile.Domain : new Interval(0, 1);
        public override Point3d PointAt(double u, double v) => m_profile.PointAt(u) + m_path * v;
        public override bool Transform(Transform xform) { var a = m_profile.PointAtStart + m_path; m_profile.Transform(xform); a.Transform(xform); m_path = a - m_profile.PointAtStart; return true; }
        public override GeometryBase Duplicate() => new Extrusion { m_profile = m_profile.DuplicateCurve(), m_path = m_path, m_cap = m_cap };
        // one ruled face per profile segment, and planar caps
        public override Brep ToBrep()
        {
            var b = new Brep(); var top = m_profile.DuplicateCurve(); top.Translate(m_path);
            var segs = m_profile.TryGetPolyline(out Polyline pl) ? pl.GetSegments().Select(l => (Curve)new LineCurve(l)).ToArray() : new[] { m_profile };
            foreach (var s in segs)
            {
                var t = s.DuplicateCurve(); t.Translate(m_path); var srf = NurbsSurface.CreateRuledSurface(s, t); if (srf == null) continue;
                b.AddFace(srf, new[] { s, new LineCurve(s.PointAtEnd, t.PointAtEnd), t, new LineCurve(t.PointAtStart, s.PointAtStart) });
            }
            if (m_cap) foreach (var c in new[] { m_profile, top }) foreach (var cap in Brep.CreatePlanarBreps(c, RhinoMath.SqrtEpsilon) ?? new Brep[0]) b.Append(cap);
            return b;
        }
    }
}

namespace Rhino.Geometry.Collections
{
    public partial class BrepFaceList : IEnumerable<BrepFace>
    {
        readonly List<BrepFace> m_list;
        internal BrepFaceList(List<BrepFace> list) { m_list = list; }
        public int Count => m_list.Count;
        public BrepFace this[int index] => m_list[index];
        public IEnumerator<BrepFace> GetEnumerator() => m_list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public partial class BrepEdgeList : IEnumerable<BrepEdge>
    {
        readonly List<BrepEdge> m_list;
        internal BrepEdgeList(List<BrepEdge> list) { m_list = list; }
        public int Count => m_list.Count;
        public BrepEdge this[int index] => m_list[index];
        public IEnumerator<BrepEdge> GetEnumerator() => m_list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
