// Stand-in for the geometry library: RhinoList<T> and Point3dList.
using System.Collections.Generic;
using Rhino.Geometry;
namespace Rhino.Collections
{
    public partial class RhinoList<T> : List<T>
    {
        /// <summary>
        /// The stub builds on List&lt;T&gt;, which RhinoCommon's RhinoList does not: the real class
        /// keeps its own item array and implements the list interfaces itself.
        /// </summary>
        public RhinoList() { }
        public RhinoList(int initialCapacity) : base(initialCapacity) { }
        public RhinoList(IEnumerable<T> collection) : base(collection) { }
        public T First { get => this[0]; set => this[0] = value; }
        public T Last { get => this[Count - 1]; set => this[Count - 1] = value; }
        public RhinoList<T> Duplicate() => new RhinoList<T>(this);
    }

    public partial class Point3dList : RhinoList<Point3d>
    {
        public Point3dList() { }
        public Point3dList(int initialCapacity) : base(initialCapacity) { }
        public Point3dList(IEnumerable<Point3d> collection) : base(collection) { }
        public Point3dList(params Point3d[] initialPoints) : base(initialPoints) { }
        public void Add(double x, double y, double z) => Add(new Point3d(x, y, z));
        public BoundingBox BoundingBox => new BoundingBox(this);
        public void Transform(Transform xform) { for (int i = 0; i < Count; i++) { var p = this[i]; p.Transform(xform); this[i] = p; } }
        // coordinate view: list.Z[i] = value
        public CoordinateAccess Z => new CoordinateAccess(this, 2);
        public partial class CoordinateAccess
        {
            readonly Point3dList m_list; readonly int m_axis;
            internal CoordinateAccess(Point3dList list, int axis) { m_list = list; m_axis = axis; }
            public double this[int index] { get => m_list[index][m_axis]; set { var p = m_list[index]; p[m_axis] = value; m_list[index] = p; } }
        }
    }
}
