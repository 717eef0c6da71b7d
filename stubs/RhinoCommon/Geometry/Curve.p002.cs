// Stand-in for the geometry library: Curve and PolylineCurve (the members the field line uses).
namespace Rhino.Geometry
{
    public abstract partial class Curve
    {
        public abstract Point3d PointAtStart { get; }
        public abstract Point3d PointAtEnd { get; }
    }

    public partial class PolylineCurve : Curve
    {
        readonly Polyline _points;
        public PolylineCurve(System.Collections.Generic.IEnumerable<Point3d> points) { _points = new Polyline(points); }
        public int PointCount => _points.Count;
        public Point3d Point(int index) => _points[index];
        public override Point3d PointAtStart => _points[0];
        public override Point3d PointAtEnd => _points[_points.Count - 1];
    }
}
