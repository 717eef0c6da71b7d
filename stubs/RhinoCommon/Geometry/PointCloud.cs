// Stand-in for the geometry library: PointCloud as a plain list of located, coloured items.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
namespace Rhino.Geometry
{
    public partial class PointCloudItem
    {
        public Point3d Location { get; set; }
        public Color Color { get; set; }
        public Vector3d Normal { get; set; }
        public int Index { get; internal set; }
        public double X { get => Location.X; set => Location = new Point3d(value, Location.Y, Location.Z); }
        public double Y { get => Location.Y; set => Location = new Point3d(Location.X, value, Location.Z); }
        public double Z { get => Location.Z; set => Location = new Point3d(Location.X, Location.Y, value); }
    }

    public partial class PointCloud : IEnumerable<PointCloudItem>, IDisposable
    {
        readonly List<PointCloudItem> m_items = new List<PointCloudItem>();
        public PointCloud() { }
        public PointCloud(IEnumerable<Point3d> points) { AddRange(points); }
        public int Count => m_items.Count;
        public PointCloudItem this[int index] => m_items[index];
        public void Add(Point3d point) => Add(point, Color.Empty);
        public void Add(Point3d point, Color color) => m_items.Add(new PointCloudItem { Location = point, Color = color, Index = m_items.Count });
        public void AddRange(IEnumerable<Point3d> points) { foreach (var p in points) Add(p); }
        public BoundingBox GetBoundingBox(bool accurate) => new BoundingBox(m_items.ConvertAll(i => i.Location));
        public bool Transform(Transform xf) { foreach (var i in m_items) { var p = i.Location; p.Transform(xf); i.Location = p; } return true; }
        /// <summary>
        /// Dispose has an empty body in this stub, while RhinoCommon's PointCloud releases the
        /// unmanaged memory it wraps.
        /// </summary>
        public void Dispose() { }
        public IEnumerator<PointCloudItem> GetEnumerator() => m_items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
