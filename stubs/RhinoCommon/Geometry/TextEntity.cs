// Stand-in for the geometry library: a text annotation, text of a height on a plane.
namespace Rhino.Geometry
{
    public partial class TextEntity : GeometryBase
    {
        public TextEntity(string text, Plane plane, double height) { PlainText = text; Plane = plane; TextHeight = height; }
        public string PlainText { get; set; }
        public Plane Plane { get; set; }
        public double TextHeight { get; set; }
        public override BoundingBox GetBoundingBox(bool accurate) => new Display.Text3d(PlainText, Plane, TextHeight).BoundingBox;
        public override bool Transform(Transform xform) { var p = Plane; p.Transform(xform); Plane = p; return true; }
        public override GeometryBase Duplicate() => new TextEntity(PlainText, Plane, TextHeight);
    }
}
