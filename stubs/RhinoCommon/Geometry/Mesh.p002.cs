// Stand-in for the geometry library: Mesh as vertex, face and vertex-colour lists (the members the field sections use).
using System.Collections.Generic;
using System.Drawing;
namespace Rhino.Geometry
{
    public partial class Mesh
    {
        public Mesh() { Vertices = new Collections.MeshVertexList { Owner = this }; Faces = new Collections.MeshFaceList(); VertexColors = new Collections.MeshVertexColorList(this); }
        public Collections.MeshVertexList Vertices { get; }
        public Collections.MeshFaceList Faces { get; }
        public Collections.MeshVertexColorList VertexColors { get; }

        /// <summary>A grid of xCount by yCount quads over the plane's intervals, vertices row by row along x.</summary>
        public static Mesh CreateFromPlane(Plane plane, Interval xInterval, Interval yInterval, int xFaceCount, int yFaceCount)
        {
            if (!plane.IsValid || xFaceCount < 1 || yFaceCount < 1) return null;
            var m = new Mesh();
            for (int j = 0; j <= yFaceCount; j++)
                for (int i = 0; i <= xFaceCount; i++)
                    m.Vertices.Add(plane.PointAt(xInterval.ParameterAt((double)i / xFaceCount), yInterval.ParameterAt((double)j / yFaceCount)));
            for (int j = 0; j < yFaceCount; j++)
                for (int i = 0; i < xFaceCount; i++)
                {
                    int a = j * (xFaceCount + 1) + i;
                    m.Faces.AddFace(a, a + 1, a + xFaceCount + 2, a + xFaceCount + 1);
                }
            return m;
        }
    }

    public partial struct MeshFace
    {
        public MeshFace(int a, int b, int c, int d) { A = a; B = b; C = c; D = d; }
        public int A, B, C, D;
    }
}

namespace Rhino.Geometry.Collections
{
    public partial class MeshVertexList
    {
        readonly List<Point3f> _list = new List<Point3f>();
        public int Count => _list.Count;
        public Point3f this[int index] { get => _list[index]; set => _list[index] = value; }
        public int Add(Point3d p) { _list.Add((Point3f)p); return _list.Count - 1; }
    }

    public partial class MeshFaceList
    {
        readonly List<MeshFace> _list = new List<MeshFace>();
        public int Count => _list.Count;
        public MeshFace this[int index] => _list[index];
        public int AddFace(int a, int b, int c, int d) { _list.Add(new MeshFace(a, b, c, d)); return _list.Count - 1; }
    }

    public partial class MeshVertexColorList
    {
        readonly Mesh _mesh;
        readonly List<Color> _list = new List<Color>();
        internal MeshVertexColorList(Mesh mesh) { _mesh = mesh; }
        public int Count => _list.Count;
        public Color this[int index] { get => _list[index]; set => _list[index] = value; }
        /// <summary>One colour for every vertex.</summary>
        public bool CreateMonotoneMesh(Color baseColor)
        {
            _list.Clear();
            for (int i = 0; i < _mesh.Vertices.Count; i++) _list.Add(baseColor);
            return true;
        }
    }
}
