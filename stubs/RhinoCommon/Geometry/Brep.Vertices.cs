// Stand-in for the geometry library: a Brep's vertices, the distinct end points of its edges.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Rhino.Geometry.Collections;

namespace Rhino.Geometry
{
    public partial class Brep
    {
        /// <summary>
        /// Rebuilt from edge end points on each access; RhinoCommon reads the Brep's stored vertex
        /// table.
        /// </summary>
        public BrepVertexList Vertices => new BrepVertexList(m_edges.SelectMany(e => new[] { e.PointAtStart, e.PointAtEnd })
            .Aggregate(new List<Point3d>(), (l, p) => { if (!l.Any(q => q.DistanceTo(p) <= RhinoMath.ZeroTolerance)) l.Add(p); return l; })
            .Select(p => new BrepVertex { Location = p }).ToList());
    }

    public partial class BrepVertex
    {
        public Point3d Location { get; internal set; }
    }
}

namespace Rhino.Geometry.Collections
{
    public partial class BrepVertexList : IEnumerable<BrepVertex>
    {
        readonly List<BrepVertex> m_list;
        internal BrepVertexList(List<BrepVertex> list) { m_list = list; }
        public int Count => m_list.Count;
        public BrepVertex this[int index] => m_list[index];
        public IEnumerator<BrepVertex> GetEnumerator() => m_list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
