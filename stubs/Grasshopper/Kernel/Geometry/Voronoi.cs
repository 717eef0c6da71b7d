// Stand-in for the host SDK: planar and 3D Voronoi cells, cut plainly by half-planes and half-spaces.
using System;
using System.Collections.Generic;
using System.Linq;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Geometry.Voronoi
{
    public partial class Line2
    {
        public Node2 A, B;
        public Line2(double x0, double y0, double x1, double y1) { A = new Node2(x0, y0); B = new Node2(x1, y1); }
    }

    public partial class Region2
    {
        readonly List<Node2> m_outline;
        public Region2(IEnumerable<Node2> outline) { m_outline = outline.Where(n => n != null).ToList(); }
        // inside or on the outline (crossing count, edges count as inside)
        public bool Contains(Node2 p)
        {
            bool inside = false; int n = m_outline.Count;
            for (int i = 0, j = n - 1; i < n; j = i++)
            {
                Node2 a = m_outline[j], b = m_outline[i];
                double cross = (b.x - a.x) * (p.y - a.y) - (b.y - a.y) * (p.x - a.x), len = Math.Sqrt((b.x - a.x) * (b.x - a.x) + (b.y - a.y) * (b.y - a.y));
                if (Math.Abs(cross) <= 1e-9 * Math.Max(1, len) && (p.x - a.x) * (p.x - b.x) <= 1e-12 && (p.y - a.y) * (p.y - b.y) <= 1e-12) return true;
                if ((a.y > p.y) != (b.y > p.y) && p.x < a.x + (p.y - a.y) * (b.x - a.x) / (b.y - a.y)) inside = !inside;
            }
            return inside;
        }
    }

    public partial class Cell2
    {
        public Node2 M;
        public Node2List C;
        public Cell2(Node2 node, IEnumerable<Node2> outline) { M = node; C = new Node2List(outline.Where(n => n != null).Select(n => new Node2(n.x, n.y))); }
        // starts as the square of half-size radius around the node
        public Cell2(Node2 node, double radius) : this(node, new[] { new Node2(node.x - radius, node.y - radius), new Node2(node.x + radius, node.y - radius), new Node2(node.x + radius, node.y + radius), new Node2(node.x - radius, node.y + radius) }) { }

        // keeps the part on the node's side of the line
        public bool Slice(Line2 line)
        {
            double nx = line.A.y - line.B.y, ny = line.B.x - line.A.x, side = nx * (M.x - line.A.x) + ny * (M.y - line.A.y);
            if (side == 0) return false;
            if (side > 0) { nx = -nx; ny = -ny; }
            Clip(nx, ny, nx * line.A.x + ny * line.A.y);
            return true;
        }

        // keeps the part where nx*x + ny*y <= d (Sutherland-Hodgman)
        internal void Clip(double nx, double ny, double d)
        {
            var src = C.InternalList; var res = new List<Node2>(); int n = src.Count;
            for (int i = 0; i < n; i++)
            {
                Node2 a = src[i], b = src[(i + 1) % n];
                double fa = nx * a.x + ny * a.y - d, fb = nx * b.x + ny * b.y - d;
                if (fa <= 0) res.Add(a);
                if ((fa < 0 && fb > 0) || (fa > 0 && fb < 0)) { double t = fa / (fa - fb); res.Add(new Node2(a.x + t * (b.x - a.x), a.y + t * (b.y - a.y))); }
            }
            C = new Node2List(res);
        }

        // closed outline in world XY
        public Polyline ToPolyline()
        {
            if (C.Count < 2) return null;
            var pl = new Polyline(C.Count + 1);
            foreach (var n in C) pl.Add(n.x, n.y, 0);
            pl.Add(pl[0]);
            return pl;
        }
    }

    public static partial class Solver
    {
        static Cell2 Cut(Node2List nodes, int i, IEnumerable<int> others, IEnumerable<Node2> outline)
        {
            var a = nodes[i]; if (a == null) return null;
            var cell = new Cell2(a, outline);
            foreach (int j in others)
            {
                var b = nodes[j]; if (j == i || b == null || (b.x == a.x && b.y == a.y)) continue;
                // bisector half-plane of a and b, on a's side
                double nx = b.x - a.x, ny = b.y - a.y;
                cell.Clip(nx, ny, nx * 0.5 * (a.x + b.x) + ny * 0.5 * (a.y + b.y));
            }
            return cell;
        }

        // every cell cut by every other node
        public static List<Cell2> Solve_BruteForce(Node2List nodes, IEnumerable<Node2> outline)
            => Enumerable.Range(0, nodes.Count).Select(i => Cut(nodes, i, Enumerable.Range(0, nodes.Count), outline)).ToList();

        // every cell cut by its Delaunay neighbours only
        public static List<Cell2> Solve_Connectivity(Node2List nodes, Delaunay.Connectivity connectivity, IEnumerable<Node2> outline)
        {
            if (connectivity == null) return null;
            return Enumerable.Range(0, nodes.Count).Select(i => Cut(nodes, i, connectivity.GetConnections(i), outline)).ToList();
        }
    }

    // a convex polyhedron cell: facets are planar polygons; box facets count as boundary
    public partial class Cell3
    {
        public partial class Facet { public List<Point3d> Points; public bool Boundary; }
        public Point3d M;
        public List<Facet> Facets = new List<Facet>();
        public Cell3(Point3d node, Box box)
        {
            M = node;
            int[][] quads = { new[] { 0, 3, 2, 1 }, new[] { 4, 5, 6, 7 }, new[] { 0, 1, 5, 4 }, new[] { 1, 2, 6, 5 }, new[] { 2, 3, 7, 6 }, new[] { 3, 0, 4, 7 } };
            var c = new[] { box.PointAt(0, 0, 0), box.PointAt(1, 0, 0), box.PointAt(1, 1, 0), box.PointAt(0, 1, 0), box.PointAt(0, 0, 1), box.PointAt(1, 0, 1), box.PointAt(1, 1, 1), box.PointAt(0, 1, 1) };
            foreach (var q in quads) Facets.Add(new Facet { Points = q.Select(i => c[i]).ToList(), Boundary = true });
        }
        public int BoundaryCount => Facets.Count(f => f.Boundary);

        // cuts the cell by the bisector plane between its node and each of the points
        public void Slice(List<Point3d> points)
        {
            foreach (var p in points)
            {
                var n = p - M; if (n.IsZero) continue;
                Cut(n, n * (Vector3d)(0.5 * (M + p)));
            }
        }

        // keeps the part where n.x <= d and closes the cut with a new facet
        void Cut(Vector3d n, double d)
        {
            var cap = new List<Point3d>(); var kept = new List<Facet>();
            foreach (var f in Facets)
            {
                var res = new List<Point3d>(); int k = f.Points.Count;
                for (int i = 0; i < k; i++)
                {
                    Point3d a = f.Points[i], b = f.Points[(i + 1) % k];
                    double fa = n * (Vector3d)a - d, fb = n * (Vector3d)b - d;
                    if (fa <= 0) res.Add(a);
                    if (fa == 0) cap.Add(a);
                    if ((fa < 0 && fb > 0) || (fa > 0 && fb < 0)) { var x = a + fa / (fa - fb) * (b - a); res.Add(x); cap.Add(x); }
                }
                if (res.Count >= 3) kept.Add(new Facet { Points = res, Boundary = f.Boundary });
            }
            Facets = kept;
            // the cap's corners, unique, ordered around their centre in the cutting plane
            var pts = new List<Point3d>();
            foreach (var c in cap) if (!pts.Any(q => q.DistanceTo(c) < 1e-9)) pts.Add(c);
            if (pts.Count < 3) return;
            var centre = new Point3d(pts.Average(q => q.X), pts.Average(q => q.Y), pts.Average(q => q.Z));
            var pl = new Plane(centre, n);
            pts = pts.OrderBy(q => { pl.ClosestParameter(q, out double s, out double t); return Math.Atan2(t, s); }).ToList();
            Facets.Add(new Facet { Points = pts, Boundary = false });
        }
    }
}
