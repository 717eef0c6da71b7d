// Stand-in for the host SDK: a generic 3D point container with nearest-item search.
using System.Collections.Generic;
using System.Linq;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Geometry.SpatialTrees
{
    public delegate void Node3d_Coordinates<T>(T item, ref double x, ref double y, ref double z);

    public partial class Node3d_Item<T>
    {
        public T Item; public int GlobalIndex;
    }

    // items kept in insertion order (removed ones leave a gap); the search is a plain scan
    public partial class Node3d<T>
    {
        readonly Node3d_Coordinates<T> m_coords;
        readonly List<Node3d_Item<T>> m_items = new List<Node3d_Item<T>>();
        public Node3d(Node3d_Coordinates<T> coordinates, BoundingBox box, int groupSize) { m_coords = coordinates; }
        Point3d At(T item) { double x = 0, y = 0, z = 0; m_coords(item, ref x, ref y, ref z); return new Point3d(x, y, z); }
        public void Add(T item) => m_items.Add(new Node3d_Item<T> { Item = item, GlobalIndex = m_items.Count });
        public bool Remove(int globalIndex)
        {
            if (globalIndex < 0 || globalIndex >= m_items.Count || m_items[globalIndex] == null) return false;
            m_items[globalIndex] = null; return true;
        }
        public Node3d_Item<T> NearestItem(T item)
        {
            var p = At(item);
            return m_items.Where(i => i != null).OrderBy(i => At(i.Item).DistanceToSquared(p)).FirstOrDefault();
        }
        public List<T> ItemsGlobal => m_items.Where(i => i != null).Select(i => i.Item).ToList();
    }
}
