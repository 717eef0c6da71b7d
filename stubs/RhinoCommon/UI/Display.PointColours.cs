// Stand-in for the geometry library's display: points drawn in one colour, printed.
using System.Collections.Generic;
using System.Drawing;
using Rhino.Geometry;

namespace Rhino.Display
{
    public partial class DisplayPipeline
    {
        public void DrawPoints(IEnumerable<Point3d> points, PointStyle style, int radius, Color color) =>
            Record($"points {string.Join(" ", points)} style {style} radius {radius} colour {color.R},{color.G},{color.B}");
    }
}
