// Stand-in for the geometry library: Mesh as vertex, face, normal and colour lists, with plain builders.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Rhino.Geometry.Collections;
namespace Rhino.Geometry
{
    [Serializable]
    public partial struct MeshFace
    {
        public MeshFace(int a, int b, int c) : this(a, b, c, c) { }
        public MeshFace(int a, int b, int c, int d) { A = a; B = b; C = c; D = d; }
        public int A, B, C, D;
        public bool IsTriangle => C == D;
        public bool IsQuad => C != D;
        public MeshFace Flip() => IsTriangle ? new MeshFace(A, C, B) : new MeshFace(A, D, C, B);
        internal int[] Corners => IsTriangle ? new[] { A, B, C } : new[] { A, B, C, D };
    }

    public partial class MeshingParameters
    {
        /// <summary>
        /// All four presets here return the same default-constructed parameters, so they carry
        /// identical settings. In RhinoCommon, these presets differ from each other.
        /// </summary>
        public static MeshingParameters Minimal => new MeshingParameters();
        public static MeshingParameters Coarse => new MeshingParameters();
        public static MeshingParameters FastRenderMesh => new MeshingParameters();
        public static MeshingParameters QualityRenderMesh => new MeshingParameters();
        /// <summary>
        /// The document argument is ignored and default parameters come back, whereas RhinoCommon
        /// reads the document's current mesh settings.
        /// </summary>
        public static MeshingParameters DocumentCurrentSetting(RhinoDoc doc) => new MeshingParameters();
        public double MinimumEdgeLength { get; set; }
        public bool JaggedSeams { get; set; }
        public bool ClosedObjectPostProcess { get; set; }
    }

    public partial class Mesh : GeometryBase
    {
        public Mesh() { Vertices = new MeshVertexList(this); Faces = new MeshFaceList(); Normals = new MeshVertexNormalList(this); VertexColors = new MeshVertexColorList(this); }
        public MeshVertexList Vertices { get; }
        public MeshFaceList Faces { get; }
        public MeshVertexNormalList Normals { get; }
        public MeshVertexColorList VertexColors { get; }
        public override bool IsValid => Vertices.Count > 0 && Faces.Count > 0 && Faces.All(f => f.Corners.All(i => i >= 0 && i < Vertices.Count));
        // closed when every edge has two faces; vertices at one position count as one, so unwelded seams close
        public bool IsClosed
        {
            get
            {
                var at = new Dictionary<Point3f, int>(); var id = Vertices.Select(v => at.TryGetValue(v, out int k) ? k : at[v] = at.Count).ToArray();
                return Faces.Count > 0 && Edges(i => (uint)i < id.Length ? id[i] : i).GroupBy(e => e).All(g => g.Count() == 2);
            }
        }
        IEnumerable<(int, int)> Edges(Func<int, int> id = null) =>
            Faces.SelectMany(f => { var c = f.Corners.Select(id ?? (i => i)).ToArray(); return c.Select((v, i) => (Math.Min(v, c[(i + 1) % c.Length]), Math.Max(v, c[(i + 1) % c.Length]))); });
        public override BoundingBox GetBoundingBox(bool accurate) => new BoundingBox(Vertices.Select(p => (Point3d)p));
        public override bool Transform(Transform xform)
        {
            for (int i = 0; i < Vertices.Count; i++) { var p = Vertices[i]; p.Transform(xform); Vertices[i] = p; }
            if (Normals.Count > 0) Normals.ComputeNormals(); return true;
        }
        public override GeometryBase Duplicate() => DuplicateMesh();
        public Mesh DuplicateMesh() { var m = new Mesh(); m.Append(this); return m; }
        public void Append(Mesh other)
        {
            if (other == null) return; int n = Vertices.Count;
            foreach (var v in other.Vertices) Vertices.Add(v.X, v.Y, v.Z);
            foreach (var f in other.Faces) Faces.AddFace(f.A + n, f.B + n, f.C + n, f.D + n);
            foreach (var c in other.VertexColors) VertexColors.Add(c);
            if (other.Normals.Count > 0) Normals.ComputeNormals();
        }
        public void Append(IEnumerable<Mesh> meshes) { foreach (var m in meshes) Append(m); }
        public void Flip(bool vertexNormals, bool faceNormals, bool faceOrientation)
        {
            if (faceOrientation) for (int i = 0; i < Faces.Count; i++) Faces[i] = Faces[i].Flip();
            // The faceNormals argument is ignored. Vertex normals are recomputed from the faces
            // rather than reversed, so they only turn over when faceOrientation is also true.
            // RhinoCommon reverses them whenever vertexNormals is true.
            if (vertexNormals && Normals.Count > 0) Normals.ComputeNormals();
        }
        // reducing and splitting meshes are kernel work: they fail
        public bool Reduce(int desiredPolygonCount, bool allowDistortion, int accuracy, bool normalizeSize) => false;
        public Mesh[] Split(Mesh mesh) => new Mesh[0];
        public Point3d ClosestPoint(Point3d testPoint)
        {
            var best = Point3d.Unset; double bd = double.MaxValue;
            foreach (var f in Faces)
            {
                var c = f.Corners;
                for (int k = 1; k + 1 < c.Length; k++) { var q = ClosestOnTriangle(testPoint, Vertices[c[0]], Vertices[c[k]], Vertices[c[k + 1]]); double d = q.DistanceTo(testPoint); if (d < bd) { bd = d; best = q; } }
            }
            return best;
        }
        static Point3d ClosestOnTriangle(Point3d p, Point3d a, Point3d b, Point3d c)
        {
            var n = Vector3d.CrossProduct(b - a, c - a);
            if (n.Unitize())
            {
                var q = p - ((p - a) * n) * n;
                bool inside = Vector3d.CrossProduct(b - a, q - a) * n >= 0 && Vector3d.CrossProduct(c - b, q - b) * n >= 0 && Vector3d.CrossProduct(a - c, q - c) * n >= 0;
                if (inside) return q;
            }
            return new[] { new Line(a, b).ClosestPoint(p, true), new Line(b, c).ClosestPoint(p, true), new Line(c, a).ClosestPoint(p, true) }.OrderBy(x => x.DistanceTo(p)).First();
        }

        /// <summary>A grid of xCount by yCount quads over the plane's intervals, vertices row by row along x.</summary>
        public static Mesh CreateFromPlane(Plane plane, Interval xInterval, Interval yInterval, int xFaceCount, int yFaceCount)
        {
            if (!plane.IsValid || xFaceCount < 1 || yFaceCount < 1) return null;
            return Grid(xFaceCount, yFaceCount, (u, v) => plane.PointAt(xInterval.ParameterAt(u), yInterval.ParameterAt(v)));
        }
        internal static Mesh Grid(int nx, int ny, Func<double, double, Point3d> at)
        {
            var m = new Mesh();
            for (int j = 0; j <= ny; j++) for (int i = 0; i <= nx; i++) m.Vertices.Add(at((double)i / nx, (double)j / ny));
            for (int j = 0; j < ny; j++) for (int i = 0; i < nx; i++) { int a = j * (nx + 1) + i; m.Faces.AddFace(a, a + 1, a + nx + 2, a + nx + 1); }
            return m;
        }
        // six gridded sides (shared edge vertices are not welded)
        public static Mesh CreateFromBox(Box box, int xCount, int yCount, int zCount)
        {
            if (!box.IsValid) return null; var m = new Mesh(); var c = box.Center;
            void Side(Func<double, double, Point3d> f, int a, int b) { var g = Grid(a, b, f); m.Append(g); }
            Side((u, v) => box.PointAt(u, 1 - v, 0), xCount, yCount); Side((u, v) => box.PointAt(u, v, 1), xCount, yCount);
            Side((u, v) => box.PointAt(u, 0, v), xCount, zCount); Side((u, v) => box.PointAt(1 - u, 1, v), xCount, zCount);
            Side((u, v) => box.PointAt(0, 1 - u, v), yCount, zCount); Side((u, v) => box.PointAt(1, u, v), yCount, zCount);
            m.Normals.ComputeNormals(); return m;
        }
        public static Mesh CreateFromBox(BoundingBox box, int xCount, int yCount, int zCount) => CreateFromBox(new Box(box), xCount, yCount, zCount);
        public static Mesh CreateFromSphere(Sphere sphere, int xCount, int yCount)
        {
            if (!sphere.IsValid || xCount < 3 || yCount < 2) return null;
            var m = Grid(xCount, yCount, (u, v) => sphere.PointAt(2 * Math.PI * u, Math.PI * (v - 0.5)));
            m.Normals.ComputeNormals(); return m;
        }
        // ear clipping in the polygon's best-fit plane
        public static Mesh CreateFromClosedPolyline(Polyline polyline)
        {
            if (polyline == null || !polyline.IsClosed) return null;
            var pts = polyline.Take(polyline.Count - 1).ToList();
            if (Plane.FitPlaneToPoints(pts, out Plane pl) == PlaneFitResult.Failure) return null;
            var uv = pts.Select(p => { pl.ClosestParameter(p, out double u, out double v); return new Point2d(u, v); }).ToList();
            double area = 0; for (int i = 0; i < uv.Count; i++) { var a = uv[i]; var b = uv[(i + 1) % uv.Count]; area += a.X * b.Y - b.X * a.Y; }
            var idx = Enumerable.Range(0, pts.Count).ToList(); if (area < 0) idx.Reverse();
            var m = new Mesh(); foreach (var p in pts) m.Vertices.Add(p);
            double Cross(Point2d o, Point2d a, Point2d b) => (a.X - o.X) * (b.Y - o.Y) - (a.Y - o.Y) * (b.X - o.X);
            int guard = 0;
            while (idx.Count > 3 && guard++ < 10000)
            {
                for (int k = 0; k < idx.Count; k++)
                {
                    int i0 = idx[(k + idx.Count - 1) % idx.Count], i1 = idx[k], i2 = idx[(k + 1) % idx.Count];
                    if (Cross(uv[i0], uv[i1], uv[i2]) <= 0) continue;
                    bool ear = idx.All(j => j == i0 || j == i1 || j == i2 || !(Cross(uv[i0], uv[i1], uv[j]) >= 0 && Cross(uv[i1], uv[i2], uv[j]) >= 0 && Cross(uv[i2], uv[i0], uv[j]) >= 0));
                    if (!ear) continue;
                    m.Faces.AddFace(i0, i1, i2); idx.RemoveAt(k); break;
                }
            }
            if (idx.Count == 3) m.Faces.AddFace(idx[0], idx[1], idx[2]);
            return m;
        }
        // each face of the Brep meshed as a grid over its surface (trims ignored)
        public static Mesh[] CreateFromBrep(Brep brep, MeshingParameters meshingParameters)
        {
            if (brep == null) return null;
            // The meshing parameters are ignored: every face becomes the same 8 by 8 grid of
            // quads. RhinoCommon sizes the mesh from those parameters.
            return brep.Faces.Select(f => { var u = f.Domain(0); var v = f.Domain(1); var g = Grid(8, 8, (a, b) => f.PointAt(u.ParameterAt(a), v.ParameterAt(b))); g.Normals.ComputeNormals(); return g; }).ToArray();
        }
    }
}

namespace Rhino.Geometry.Collections
{
    public partial class MeshVertexList : IEnumerable<Point3f>
    {
        readonly Mesh m_mesh; readonly List<Point3f> _list = new List<Point3f>();
        internal MeshVertexList(Mesh mesh) { m_mesh = mesh; }
        public int Count => _list.Count;
        public Point3f this[int index] { get => _list[index]; set => _list[index] = value; }
        public int Add(Point3d p) { _list.Add((Point3f)p); return _list.Count - 1; }
        public int Add(double x, double y, double z) => Add(new Point3d(x, y, z));
        public int Add(float x, float y, float z) => Add(new Point3d(x, y, z));
        // an index one past the end appends
        public bool SetVertex(int index, Point3d vertex) { if (index == _list.Count) _list.Add((Point3f)vertex); else _list[index] = (Point3f)vertex; return true; }
        public bool SetVertex(int index, double x, double y, double z) => SetVertex(index, new Point3d(x, y, z));
        public Point3d[] ToPoint3dArray() => _list.Select(p => (Point3d)p).ToArray();
        public Point3f[] ToPoint3fArray() => _list.ToArray();
        public int[] GetConnectedVertices(int vertexIndex)
        {
            var r = new List<int>();
            foreach (var f in m_mesh.Faces) { var c = f.Corners; int k = Array.IndexOf(c, vertexIndex); if (k < 0) continue; foreach (var n in new[] { c[(k + 1) % c.Length], c[(k + c.Length - 1) % c.Length] }) if (!r.Contains(n)) r.Add(n); }
            return r.ToArray();
        }
        // vertices within the distance of an earlier one move onto it; returns how many moved
        public int Align(double distance)
        {
            int moved = 0;
            for (int i = 0; i < _list.Count; i++) for (int j = 0; j < i; j++) if (_list[i] != _list[j] && _list[i].DistanceTo(_list[j]) <= distance) { _list[i] = _list[j]; moved++; break; }
            return moved;
        }
        // merges vertices at the same location and renumbers the faces
        public bool CombineIdentical(bool ignoreNormals, bool ignoreAdditional)
        {
            // Both flags are ignored, so vertices merge on position alone. In RhinoCommon,
            // vertices whose normals differ stay apart unless ignoreNormals is true.
            var map = new int[_list.Count]; var keep = new List<Point3f>(); var where = new Dictionary<Point3f, int>();
            for (int i = 0; i < _list.Count; i++) { if (!where.TryGetValue(_list[i], out int k)) { k = keep.Count; keep.Add(_list[i]); where[_list[i]] = k; } map[i] = k; }
            if (keep.Count == _list.Count) return false;
            _list.Clear(); _list.AddRange(keep);
            for (int i = 0; i < m_mesh.Faces.Count; i++) { var f = m_mesh.Faces[i]; m_mesh.Faces[i] = new MeshFace(map[f.A], map[f.B], map[f.C], map[f.D]); }
            if (m_mesh.Normals.Count > 0) m_mesh.Normals.ComputeNormals();
            return true;
        }
        public IEnumerator<Point3f> GetEnumerator() => _list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public partial class MeshFaceList : IEnumerable<MeshFace>
    {
        readonly List<MeshFace> _list = new List<MeshFace>();
        public int Count => _list.Count;
        public MeshFace this[int index] { get => _list[index]; set => _list[index] = value; }
        public int AddFace(MeshFace face) { _list.Add(face); return _list.Count - 1; }
        public int AddFace(int a, int b, int c) => AddFace(new MeshFace(a, b, c));
        public int AddFace(int a, int b, int c, int d) => AddFace(new MeshFace(a, b, c, d));
        // an index one past the end appends
        public bool SetFace(int index, MeshFace face) { if (index == _list.Count) _list.Add(face); else _list[index] = face; return true; }
        public bool SetFace(int index, int a, int b, int c) => SetFace(index, new MeshFace(a, b, c));
        public bool SetFace(int index, int a, int b, int c, int d) => SetFace(index, new MeshFace(a, b, c, d));
        public IEnumerator<MeshFace> GetEnumerator() => _list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public partial class MeshVertexNormalList : IEnumerable<Vector3f>
    {
        readonly Mesh m_mesh; readonly List<Vector3f> _list = new List<Vector3f>();
        internal MeshVertexNormalList(Mesh mesh) { m_mesh = mesh; }
        public int Count => _list.Count;
        public Vector3f this[int index] { get => _list[index]; set => _list[index] = value; }
        // area-weighted sums of the face normals at each vertex
        public bool ComputeNormals()
        {
            var n = new Vector3d[m_mesh.Vertices.Count];
            foreach (var f in m_mesh.Faces)
            {
                var c = f.Corners; Point3d p0 = m_mesh.Vertices[c[0]];
                var fn = Vector3d.Zero; for (int k = 1; k + 1 < c.Length; k++) fn += Vector3d.CrossProduct((Point3d)m_mesh.Vertices[c[k]] - p0, (Point3d)m_mesh.Vertices[c[k + 1]] - p0);
                foreach (var i in c) n[i] += fn;
            }
            _list.Clear(); foreach (var v in n) { var u = v; u.Unitize(); _list.Add((Vector3f)u); }
            return true;
        }
        public IEnumerator<Vector3f> GetEnumerator() => _list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public partial class MeshVertexColorList : IEnumerable<Color>
    {
        readonly Mesh _mesh;
        readonly List<Color> _list = new List<Color>();
        internal MeshVertexColorList(Mesh mesh) { _mesh = mesh; }
        public int Count => _list.Count;
        public Color this[int index] { get => _list[index]; set => _list[index] = value; }
        public int Add(Color color) { _list.Add(color); return _list.Count - 1; }
        /// <summary>One colour for every vertex.</summary>
        public bool CreateMonotoneMesh(Color baseColor)
        {
            _list.Clear();
            for (int i = 0; i < _mesh.Vertices.Count; i++) _list.Add(baseColor);
            return true;
        }
        public IEnumerator<Color> GetEnumerator() => _list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
