// Stand-in for the geometry library's display: the remaining drawing calls, each printed as one line saying what and how many;
// a fixed top viewport, 3D text and display materials.
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Rhino.Geometry;

namespace Rhino.Display
{
    public partial class DisplayPipeline
    {
        public void DrawLine(Line line, Color color) => DrawLine(line, color, 1);
        public void DrawLine(Line line, Color color, int thickness) => Record($"line {line.From} to {line.To} colour {C(color)} thickness {thickness}");
        public void DrawLine(Point3d from, Point3d to, Color color) => DrawLine(new Line(from, to), color, 1);
        public void DrawLine(Point3d from, Point3d to, Color color, int thickness) => DrawLine(new Line(from, to), color, thickness);
        public void DrawLines(IEnumerable<Line> lines, Color color) => DrawLines(lines, color, 1);
        public void DrawLines(IEnumerable<Line> lines, Color color, int thickness) => Record($"{lines.Count()} lines colour {C(color)} thickness {thickness}");
        public void DrawDottedLine(Point3d from, Point3d to, Color color) => Record($"dotted line {from} to {to} colour {C(color)}");
        public void DrawPoint(Point3d point, Color color) => DrawPoint(point, PointStyle.SquareSolid, 3, color);
        public void DrawPoint(Point3d point, PointStyle style, int radius, Color color) => Record($"point {point} style {style} radius {radius} colour {C(color)}");
        public void DrawDot(Point3d location, string text) => Record($"dot '{text}' at {location}");
        public void Draw2dText(string text, Color color, Point3d worldLocation, bool middleJustified, int height) => Record($"2d text '{text}' at {worldLocation} colour {C(color)} height {height}{(middleJustified ? " centred" : "")}");
        public void Draw3dText(Text3d text, Color color) => Record($"3d text '{text.Text}' at {text.TextPlane.Origin} height {text.Height} colour {C(color)}");
        public void DrawCurve(Curve curve, Color color) => DrawCurve(curve, color, 1);
        public void DrawCurve(Curve curve, Color color, int thickness) => Record($"curve {curve?.GetType().Name} from {curve?.PointAtStart} to {curve?.PointAtEnd} colour {C(color)} thickness {thickness}");
        public void DrawPolyline(IEnumerable<Point3d> polyline, Color color, int thickness) => Record($"polyline of {polyline.Count()} points colour {C(color)} thickness {thickness}");
        public void DrawPolygon(IEnumerable<Point3d> points, Color color, bool filled) => Record($"{(filled ? "filled " : "")}polygon of {points.Count()} points colour {C(color)}");
        public void DrawArc(Arc arc, Color color) => DrawArc(arc, color, 1);
        public void DrawArc(Arc arc, Color color, int thickness) => Record($"arc at {arc.Center} radius {arc.Radius} angle {arc.Angle} colour {C(color)} thickness {thickness}");
        /// <summary>
        /// thickness and rotation are not used here, unlike RhinoCommon, which applies both to the
        /// drawn marker.
        /// </summary>
        public void DrawMarker(Point3d tip, Vector3d direction, Color color, int thickness, double size, double rotation) => Record($"marker at {tip} direction {direction} colour {C(color)} size {size}");
        public void DrawMeshShaded(Mesh mesh, DisplayMaterial material) => Record($"shaded mesh of {mesh.Vertices.Count} vertices, {mesh.Faces.Count} faces colour {C(material.Diffuse)} transparency {material.Transparency}");
        public void DrawMeshWires(Mesh mesh, Color color) => Record($"mesh wires of {mesh.Faces.Count} faces colour {C(color)}");
        public void DrawMeshFalseColors(Mesh mesh) => Record($"false-colour mesh of {mesh.Vertices.Count} vertices, {mesh.VertexColors.Count} colours");
    }

    // one fixed viewport looking down on the world XY plane at one pixel per unit
    public partial class RhinoViewport
    {
        /// <summary>
        /// Always world XY here, whereas RhinoCommon takes the near plane from the view's camera
        /// frustum, so it moves with the view.
        /// </summary>
        public bool GetFrustumNearPlane(out Plane plane) { plane = Plane.WorldXY; return true; }
        /// <summary>
        /// Always one pixel per unit here, whereas RhinoCommon computes the scale from the view's
        /// projection at the given point, so it changes with zoom.
        /// </summary>
        public bool GetWorldToScreenScale(Point3d pointInFrustum, out double pixelsPerUnit) { pixelsPerUnit = 1.0; return true; }
        public Plane ConstructionPlane() => Plane.WorldXY;
    }

    public partial class Text3d
    {
        public Text3d(string text, Plane plane, double height) { Text = text; TextPlane = plane; Height = height; }
        public string Text { get; set; }
        public Plane TextPlane { get; set; }
        public double Height { get; set; }
        // a box of 0.6 height per character by one height
        public BoundingBox BoundingBox => new BoundingBox(new[] { TextPlane.Origin, TextPlane.PointAt(0.6 * Height * (Text?.Length ?? 0), Height) });
    }

    public partial class DisplayMaterial
    {
        public DisplayMaterial(Color diffuse, double transparency) { Diffuse = diffuse; Transparency = transparency; }
        public DisplayMaterial(Color diffuse, Color specular, Color ambient, Color emission, double shine, double transparency)
        { Diffuse = diffuse; Specular = specular; Ambient = ambient; Emission = emission; Shine = shine; Transparency = transparency; }
        public double Transparency { get; set; }
        public Color Specular { get; set; }
        public Color Ambient { get; set; }
        public Color Emission { get; set; }
        public double Shine { get; set; }
    }
}
