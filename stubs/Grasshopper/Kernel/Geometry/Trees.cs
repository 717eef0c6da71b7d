// Stand-in for the host SDK: quadtrees and octrees over node lists, with leaf actions and proximity searches.
using System;
using System.Collections.Generic;
using System.Linq;

namespace Grasshopper.Kernel.Geometry
{
    // a 2^dim-ary tree over points; cells split while they hold more than groupSize points
    internal sealed class SpatialCore
    {
        internal sealed class Cell { public double[] min, max; public List<int> nodes = new List<int>(); public Cell[] kids; }
        readonly List<double[]> m_pts; readonly int m_dim, m_group;
        internal readonly Cell Root;

        internal static (bool ok, double[] min, double[] max) Bounds(IEnumerable<double[]> pts, int dim, double inflate, bool square)
        {
            double[] min = Enumerable.Repeat(double.MaxValue, dim).ToArray(), max = Enumerable.Repeat(double.MinValue, dim).ToArray();
            bool any = false;
            foreach (var p in pts) { any = true; for (int i = 0; i < dim; i++) { min[i] = Math.Min(min[i], p[i]); max[i] = Math.Max(max[i], p[i]); } }
            if (!any) return (false, new double[dim], new double[dim]);
            double size = Enumerable.Range(0, dim).Max(i => max[i] - min[i]);
            for (int i = 0; i < dim; i++)
            {
                double half = 0.5 * (max[i] - min[i]), mid = 0.5 * (max[i] + min[i]);
                if (square) half = 0.5 * size;
                min[i] = mid - half - inflate; max[i] = mid + half + inflate;
            }
            return (true, min, max);
        }

        internal SpatialCore(List<double[]> pts, int dim, double tolerance, bool square, int groupSize)
        {
            m_pts = pts; m_dim = dim; m_group = Math.Max(1, groupSize);
            var b = Bounds(pts.Where(p => p != null), dim, tolerance, square);
            // flat extents take the largest one (or 1) so that cells have area
            double size = Enumerable.Range(0, dim).Max(i => b.max[i] - b.min[i]); if (size <= 0) size = 1;
            for (int i = 0; i < dim; i++) if (b.max[i] - b.min[i] <= 0) { b.min[i] -= 0.5 * size; b.max[i] += 0.5 * size; }
            Root = new Cell { min = b.min, max = b.max };
            for (int i = 0; i < pts.Count; i++) if (pts[i] != null) Root.nodes.Add(i);
            Split(Root, 0);
        }

        void Split(Cell c, int depth)
        {
            if (c.nodes.Count <= m_group || depth > 24) return;
            int n = 1 << m_dim; c.kids = new Cell[n];
            for (int k = 0; k < n; k++)
            {
                var kid = new Cell { min = new double[m_dim], max = new double[m_dim] };
                for (int i = 0; i < m_dim; i++)
                {
                    double mid = 0.5 * (c.min[i] + c.max[i]); bool hi = ((k >> i) & 1) == 1;
                    kid.min[i] = hi ? mid : c.min[i]; kid.max[i] = hi ? c.max[i] : mid;
                }
                c.kids[k] = kid;
            }
            foreach (int id in c.nodes)
            {
                int k = 0;
                for (int i = 0; i < m_dim; i++) if (m_pts[id][i] >= 0.5 * (c.min[i] + c.max[i])) k |= 1 << i;
                c.kids[k].nodes.Add(id);
            }
            c.nodes = null;
            foreach (var kid in c.kids) Split(kid, depth + 1);
        }

        internal IEnumerable<Cell> Leaves(Cell c)
        {
            if (c.kids == null) { yield return c; yield break; }
            foreach (var k in c.kids) foreach (var l in Leaves(k)) yield return l;
        }

        // up to count nearest points to p (not self) with min <= distance <= max, nearest first
        internal List<int> Nearest(double[] p, int self, int count, double min, double max)
        {
            var best = new List<(double d, int i)>();
            void Visit(Cell c)
            {
                double limit = best.Count >= count ? Math.Min(max, best[best.Count - 1].d) : max, box = 0;
                for (int i = 0; i < m_dim; i++) { double e = Math.Max(0, Math.Max(c.min[i] - p[i], p[i] - c.max[i])); box += e * e; }
                if (Math.Sqrt(box) > limit) return;
                if (c.kids != null) { foreach (var k in c.kids) Visit(k); return; }
                foreach (int id in c.nodes)
                {
                    if (id == self) continue;
                    double d = Math.Sqrt(Enumerable.Range(0, m_dim).Sum(i => (m_pts[id][i] - p[i]) * (m_pts[id][i] - p[i])));
                    if (d < min || d > max) continue;
                    best.Add((d, id)); best.Sort((a, b) => a.d.CompareTo(b.d));
                    if (best.Count > count) best.RemoveAt(best.Count - 1);
                }
            }
            if (count > 0) Visit(Root);
            return best.Select(b => b.i).ToList();
        }
    }

    public partial class Node2Leaf
    {
        public double x_min, x_max, y_min, y_max, x_mid, y_mid;
        public List<int> Nodes;
        public enum VorLeafRecursionResult { RecursionControl_Continue, RecursionControl_Abort }
        public partial interface ILeafAction { VorLeafRecursionResult LeafAction(Node2Leaf leaf); }
    }

    public partial class Node3Leaf
    {
        public double x_min, x_max, y_min, y_max, z_min, z_max, x_mid, y_mid, z_mid;
        public List<int> Nodes;
        public enum VorLeafRecursionResult { RecursionControl_Continue, RecursionControl_Abort }
        public partial interface ILeafAction { VorLeafRecursionResult LeafAction(Node3Leaf leaf); }
    }

    public partial class Node2Tree
    {
        readonly SpatialCore m_core;
        internal Node2Tree(SpatialCore core) { m_core = core; }
        // calls the action on every leaf (empty leaves have Nodes = null) until it aborts
        public void PerformAction(Node2Leaf.ILeafAction action, bool skipEmpty)
        {
            foreach (var c in m_core.Leaves(m_core.Root))
            {
                if (skipEmpty && c.nodes.Count == 0) continue;
                var leaf = new Node2Leaf
                {
                    x_min = c.min[0], x_max = c.max[0], y_min = c.min[1], y_max = c.max[1],
                    x_mid = 0.5 * (c.min[0] + c.max[0]), y_mid = 0.5 * (c.min[1] + c.max[1]), Nodes = c.nodes.Count == 0 ? null : c.nodes
                };
                if (action.LeafAction(leaf) == Node2Leaf.VorLeafRecursionResult.RecursionControl_Abort) return;
            }
        }
        public void SolveProximity(Node2Proximity prox)
            => prox.IndexList = m_core.Nearest(new[] { prox.Node.x, prox.Node.y }, prox.Index, prox.GroupSize, prox.MinDistance, prox.MaxDistance);
    }

    public partial class Node3Tree
    {
        readonly SpatialCore m_core;
        internal Node3Tree(SpatialCore core) { m_core = core; }
        public void PerformAction(Node3Leaf.ILeafAction action, bool skipEmpty)
        {
            foreach (var c in m_core.Leaves(m_core.Root))
            {
                if (skipEmpty && c.nodes.Count == 0) continue;
                var leaf = new Node3Leaf
                {
                    x_min = c.min[0], x_max = c.max[0], y_min = c.min[1], y_max = c.max[1], z_min = c.min[2], z_max = c.max[2],
                    x_mid = 0.5 * (c.min[0] + c.max[0]), y_mid = 0.5 * (c.min[1] + c.max[1]), z_mid = 0.5 * (c.min[2] + c.max[2]),
                    Nodes = c.nodes.Count == 0 ? null : c.nodes
                };
                if (action.LeafAction(leaf) == Node3Leaf.VorLeafRecursionResult.RecursionControl_Abort) return;
            }
        }
        public void SolveProximity(Node3Proximity prox)
            => prox.IndexList = m_core.Nearest(new[] { prox.Node.x, prox.Node.y, prox.Node.z }, prox.Index, prox.GroupSize, prox.MinDistance, prox.MaxDistance);
    }

    // a proximity query: up to groupSize neighbours of the node within [minDistance, maxDistance]
    public partial class Node2Proximity
    {
        public Node2 Node; public int Index, GroupSize; public double MinDistance, MaxDistance;
        public List<int> IndexList = new List<int>();
        public Node2Proximity(Node2 node, int index, int groupSize, double minDistance, double maxDistance)
        { Node = node; Index = index; GroupSize = groupSize; MinDistance = minDistance; MaxDistance = maxDistance; }
        public int CurrentCount => IndexList.Count;
    }

    public partial class Node3Proximity
    {
        public Node3 Node; public int Index, GroupSize; public double MinDistance, MaxDistance;
        public List<int> IndexList = new List<int>();
        public Node3Proximity(Node3 node, int index, int groupSize, double minDistance, double maxDistance)
        { Node = node; Index = index; GroupSize = groupSize; MinDistance = minDistance; MaxDistance = maxDistance; }
        public int CurrentCount => IndexList.Count;
    }
}
