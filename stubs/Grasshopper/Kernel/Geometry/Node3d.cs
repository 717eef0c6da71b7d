// Stand-in for the host SDK's 3D spatial tree of items: items placed by a coordinate delegate,
// nearest-item search, removal by global index. The search is a plain scan over the items.
using System.Collections.Generic;
using System.Linq;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Geometry.SpatialTrees
{
    public delegate void Node3dCoordinates<T>(T item, ref double x, ref double y, ref double z);

    /// <summary>An item found in the tree and its index among all items ever added.</summary>
    public partial class Node3dItem<T>
    {
        public Node3dItem(T item, int globalIndex) { Item = item; GlobalIndex = globalIndex; }
        public T Item { get; }
        public int GlobalIndex { get; }
    }

    public partial class Node3d<T>
    {
        readonly Node3dCoordinates<T> _coordinates;
        readonly List<T> _items = new List<T>();
        readonly List<bool> _removed = new List<bool>();

        public Node3d(Node3dCoordinates<T> coordinates, BoundingBox box, int capacity)
        {
            _coordinates = coordinates;
            Box = box;
        }

        public BoundingBox Box { get; }

        public void Add(T item) { _items.Add(item); _removed.Add(false); }
        public void Remove(int globalIndex) => _removed[globalIndex] = true;
        public List<T> ItemsGlobal => _items.Where((t, i) => !_removed[i]).ToList();

        Point3d At(T item)
        {
            double x = 0, y = 0, z = 0;
            _coordinates(item, ref x, ref y, ref z);
            return new Point3d(x, y, z);
        }

        /// <summary>The item closest to the given one, or null when the tree holds none.</summary>
        public Node3dItem<T> NearestItem(T item)
        {
            var p = At(item);
            int best = -1;
            double d = double.MaxValue;
            for (int i = 0; i < _items.Count; i++)
            {
                if (_removed[i]) continue;
                var di = p.DistanceTo(At(_items[i]));
                if (di < d) { d = di; best = i; }
            }
            return best < 0 ? null : new Node3dItem<T>(_items[best], best);
        }
    }
}
