// Stand-in for the geometry library: Mesh members that triangulation and smoothing use (set by index, normals, topology).
using System.Collections.Generic;
using System.Linq;
namespace Rhino.Geometry
{
    public partial class Mesh
    {
        Collections.MeshVertexNormalList _normals;
        public Collections.MeshVertexNormalList Normals => _normals ?? (_normals = new Collections.MeshVertexNormalList(this));

        // edges of the faces as vertex pairs (triangles have C == D)
        internal IEnumerable<(int, int)> Edges()
        {
            for (int f = 0; f < Faces.Count; f++)
            {
                var q = Faces[f]; var v = q.C == q.D ? new[] { q.A, q.B, q.C } : new[] { q.A, q.B, q.C, q.D };
                for (int i = 0; i < v.Length; i++) yield return (v[i], v[(i + 1) % v.Length]);
            }
        }

        // true for vertices on an edge that only one face uses
        public bool[] GetNakedEdgePointStatus()
        {
            var naked = new bool[Vertices.Count];
            foreach (var g in Edges().GroupBy(e => (System.Math.Min(e.Item1, e.Item2), System.Math.Max(e.Item1, e.Item2))).Where(g => g.Count() == 1))
                naked[g.Key.Item1] = naked[g.Key.Item2] = true;
            return naked;
        }
    }
}

namespace Rhino.Geometry.Collections
{
    public partial class MeshVertexList
    {
        internal Mesh Owner;
        // index Count appends
        public bool SetVertex(int index, Point3d vertex)
        {
            if (index == _list.Count) _list.Add((Point3f)vertex); else if (index >= 0 && index < _list.Count) _list[index] = (Point3f)vertex; else return false;
            return true;
        }
        public Point3d[] ToPoint3dArray() => _list.Select(p => new Point3d(p.X, p.Y, p.Z)).ToArray();
        public int[] GetConnectedVertices(int vertexIndex)
            => Owner.Edges().SelectMany(e => e.Item1 == vertexIndex ? new[] { e.Item2 } : e.Item2 == vertexIndex ? new[] { e.Item1 } : new int[0]).Distinct().ToArray();
    }

    public partial class MeshFaceList
    {
        public bool SetFace(int index, int a, int b, int c)
        {
            var f = new MeshFace(a, b, c, c);
            if (index == _list.Count) _list.Add(f); else if (index >= 0 && index < _list.Count) _list[index] = f; else return false;
            return true;
        }
    }

    public partial class MeshVertexNormalList
    {
        readonly Mesh _mesh; readonly List<Vector3f> _list = new List<Vector3f>();
        internal MeshVertexNormalList(Mesh mesh) { _mesh = mesh; }
        public int Count => _list.Count;
        public Vector3f this[int index] => _list[index];
        // each vertex normal is the unitized sum of the normals of its faces
        public bool ComputeNormals()
        {
            var n = new Vector3d[_mesh.Vertices.Count];
            for (int f = 0; f < _mesh.Faces.Count; f++)
            {
                var q = _mesh.Faces[f]; Point3d a = _mesh.Vertices[q.A], b = _mesh.Vertices[q.B], c = _mesh.Vertices[q.C], d = _mesh.Vertices[q.D];
                var fn = Vector3d.CrossProduct(c - a, d - b); if (q.C == q.D) fn = Vector3d.CrossProduct(b - a, c - a);
                foreach (int v in new[] { q.A, q.B, q.C, q.D }.Distinct()) n[v] += fn;
            }
            _list.Clear();
            foreach (var v in n) { var u = v; u.Unitize(); _list.Add(new Vector3f((float)u.X, (float)u.Y, (float)u.Z)); }
            return _mesh.Faces.Count > 0;
        }
    }
}
