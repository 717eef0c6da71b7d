// Stand-in for the host SDK: 2D and 3D node lists (points with a tag) used by triangulation and spatial trees.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Grasshopper.Kernel.Geometry
{
    public partial class Node2
    {
        public double x, y;
        public int tag = -1;
        public Node2() { }
        public Node2(double x, double y) { this.x = x; this.y = y; }
        public override string ToString() => $"{x},{y}";
    }

    public partial class Node3
    {
        public double x, y, z;
        public int tag = -1;
        public Node3() { }
        public Node3(double x, double y, double z) { this.x = x; this.y = y; this.z = z; }
    }

    public partial class Node2List : IEnumerable<Node2>
    {
        readonly List<Node2> m_nodes;
        public Node2List() { m_nodes = new List<Node2>(); }
        public Node2List(IEnumerable<Node2> nodes) { m_nodes = new List<Node2>(nodes); }
        public List<Node2> InternalList => m_nodes;
        public int Count => m_nodes.Count;
        public int Capacity { get => m_nodes.Capacity; set => m_nodes.Capacity = Math.Max(value, m_nodes.Count); }
        public Node2 this[int index] { get => m_nodes[index]; set => m_nodes[index] = value; }
        public Node2 Node(int index) => m_nodes[index];
        public void Append(Node2 node) => m_nodes.Add(node);
        public IEnumerator<Node2> GetEnumerator() => m_nodes.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => m_nodes.GetEnumerator();

        // nulls every node that repeats an earlier one; returns how many
        public int NullifyDuplicates()
        {
            var seen = new HashSet<(double, double)>(); int n = 0;
            for (int i = 0; i < m_nodes.Count; i++)
                if (m_nodes[i] != null && !seen.Add((m_nodes[i].x, m_nodes[i].y))) { m_nodes[i] = null; n++; }
            return n;
        }

        // box around the non-null nodes grown by the given amount on every side, optionally made square
        public bool BoundingBox(double inflate, bool square, out double x0, out double x1, out double y0, out double y1)
        {
            var b = SpatialCore.Bounds(m_nodes.Where(n => n != null).Select(n => new[] { n.x, n.y }), 2, inflate, square);
            x0 = b.min[0]; x1 = b.max[0]; y0 = b.min[1]; y1 = b.max[1];
            return b.ok;
        }

        public Node2Tree CreateTree(double tolerance, bool square, int groupSize)
            => new Node2Tree(new SpatialCore(m_nodes.Select(n => n == null ? null : new[] { n.x, n.y }).ToList(), 2, tolerance, square, groupSize));
    }

    public partial class Node3List : IEnumerable<Node3>
    {
        readonly List<Node3> m_nodes;
        public Node3List() { m_nodes = new List<Node3>(); }
        public Node3List(IEnumerable<Node3> nodes) { m_nodes = new List<Node3>(nodes); }
        public List<Node3> InternalList => m_nodes;
        public int Count => m_nodes.Count;
        public Node3 this[int index] { get => m_nodes[index]; set => m_nodes[index] = value; }
        public Node3 Node(int index) => m_nodes[index];
        public void Append(Node3 node) => m_nodes.Add(node);
        public IEnumerator<Node3> GetEnumerator() => m_nodes.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => m_nodes.GetEnumerator();

        public Node3Tree CreateTree(double tolerance, bool square, int groupSize)
            => new Node3Tree(new SpatialCore(m_nodes.Select(n => n == null ? null : new[] { n.x, n.y, n.z }).ToList(), 3, tolerance, square, groupSize));
    }
}
