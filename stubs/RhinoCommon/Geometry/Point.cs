// Stand-in for the geometry library: Point and TextDot, point-like geometry.
namespace Rhino.Geometry
{
    public partial class Point : GeometryBase
    {
        public Point(Point3d location) { Location = location; }
        public Point3d Location { get; set; }
        public override bool IsValid => Location.IsValid;
        public override BoundingBox GetBoundingBox(bool accurate) => new BoundingBox(Location, Location);
        public override bool Transform(Transform xform) { var p = Location; p.Transform(xform); Location = p; return true; }
        public override GeometryBase Duplicate() => new Point(Location);
    }

    public partial class TextDot : GeometryBase
    {
        public TextDot(string text, Point3d location) { Text = text; Point = location; }
        public string Text { get; set; }
        public Point3d Point { get; set; }
        public override BoundingBox GetBoundingBox(bool accurate) => new BoundingBox(Point, Point);
        public override bool Transform(Transform xform) { var p = Point; p.Transform(xform); Point = p; return true; }
        public override GeometryBase Duplicate() => new TextDot(Text, Point);
    }
}
