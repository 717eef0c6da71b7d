// Stand-in for the host SDK: Delaunay triangulation and planar convex hull, handed on to NetTopologySuite.
using System.Collections.Generic;
using System.Linq;
using NetTopologySuite.Geometries;
using NetTopologySuite.Triangulate;

namespace Grasshopper.Kernel.Geometry.Delaunay
{
    public partial class Face
    {
        public int A, B, C;
        public Face(int a, int b, int c) { A = a; B = b; C = c; }
    }

    public partial class Connectivity
    {
        readonly List<List<int>> m_map;
        internal Connectivity(int count) { m_map = Enumerable.Range(0, count).Select(i => new List<int>()).ToList(); }
        public int Count => m_map.Count;
        public List<int> GetConnections(int index) => m_map[index];
        internal void Link(int a, int b) { if (!m_map[a].Contains(b)) { m_map[a].Add(b); m_map[b].Add(a); } }
    }

    public static partial class Solver
    {
        internal static readonly GeometryFactory Factory = new GeometryFactory();

        // triangulation of the non-null nodes, with a lookup from coordinates back to the first node index
        static DelaunayTriangulationBuilder Build(Node2List nodes, double tolerance, out Dictionary<(double, double), int> index)
        {
            index = new Dictionary<(double, double), int>();
            for (int i = 0; i < nodes.Count; i++)
                if (nodes[i] != null && !index.ContainsKey((nodes[i].x, nodes[i].y))) index[(nodes[i].x, nodes[i].y)] = i;
            if (index.Count < 3) return null;
            var b = new DelaunayTriangulationBuilder { Tolerance = 0.0 };
            b.SetSites(index.Keys.Select(k => new Coordinate(k.Item1, k.Item2)).ToList());
            return b;
        }

        // counter-clockwise triangles; face indices are node indices
        public static List<Face> Solve_Faces(Node2List nodes, double jitter)
        {
            var faces = new List<Face>();
            var b = Build(nodes, jitter, out var index);
            if (b == null) return faces;
            var tris = b.GetTriangles(Factory);
            for (int g = 0; g < tris.NumGeometries; g++)
            {
                var c = tris.GetGeometryN(g).Coordinates;
                int a = index[(c[0].X, c[0].Y)], p = index[(c[1].X, c[1].Y)], q = index[(c[2].X, c[2].Y)];
                double cross = (c[1].X - c[0].X) * (c[2].Y - c[0].Y) - (c[1].Y - c[0].Y) * (c[2].X - c[0].X);
                faces.Add(cross >= 0 ? new Face(a, p, q) : new Face(a, q, p));
            }
            return faces;
        }

        // neighbour lists along the Delaunay edges, one list per node (nulls get none);
        // the flag is taken by callers but changes nothing here
        public static Connectivity Solve_Connectivity(Node2List nodes, double tolerance, bool includeBoundary)
        {
            var con = new Connectivity(nodes.Count);
            var b = Build(nodes, tolerance, out var index);
            if (b == null)
            {
                // two distinct nodes are each other's only neighbour
                var ids = index.Values.ToList(); if (ids.Count == 2) con.Link(ids[0], ids[1]);
                return con;
            }
            var edges = b.GetEdges(Factory);
            for (int g = 0; g < edges.NumGeometries; g++)
            {
                var c = edges.GetGeometryN(g).Coordinates;
                con.Link(index[(c[0].X, c[0].Y)], index[(c[1].X, c[1].Y)]);
            }
            return con;
        }
    }
}

namespace Grasshopper.Kernel.Geometry.ConvexHull
{
    public static partial class Solver
    {
        // indices of the hull corners in counter-clockwise order
        public static bool Compute(Node2List nodes, List<int> hull)
        {
            var index = new Dictionary<(double, double), int>();
            for (int i = 0; i < nodes.Count; i++)
                if (nodes[i] != null && !index.ContainsKey((nodes[i].x, nodes[i].y))) index[(nodes[i].x, nodes[i].y)] = i;
            if (index.Count == 0) return false;
            var pts = index.Keys.Select(k => new Coordinate(k.Item1, k.Item2)).ToArray();
            var g = new NetTopologySuite.Algorithm.ConvexHull(pts, Delaunay.Solver.Factory).GetConvexHull();
            var ring = g is Polygon poly ? (poly.Shell.IsCCW ? poly.Shell.Coordinates : poly.Shell.Reverse().Coordinates) : g.Coordinates;
            int n = g is Polygon ? ring.Length - 1 : ring.Length;
            for (int i = 0; i < n; i++) hull.Add(index[(ring[i].X, ring[i].Y)]);
            return hull.Count > 0;
        }
    }
}
