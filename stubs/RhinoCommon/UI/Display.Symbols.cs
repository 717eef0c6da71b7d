// Stand-in for the geometry library's display: the point and arrow drawing calls, printed.
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Rhino.Geometry;

namespace Rhino.Display
{
    public partial class DisplayPipeline
    {
        static string Rgb(Color c) => $"{c.R},{c.G},{c.B}";

        /// <summary>
        /// autoScaleForDpi is ignored here, unlike RhinoCommon, which scales the symbol for the
        /// screen's DPI.
        /// </summary>
        public void DrawPoints(IEnumerable<Point3d> points, PointStyle style, Color strokeColor, Color fillColor, float radius,
            float strokeWidth, float secondarySize, float rotationRadians, bool diameterIsInPixels, bool autoScaleForDpi) =>
            Record($"points {string.Join(" ", points)} style {style} stroke {Rgb(strokeColor)} fill {Rgb(fillColor)} radius {radius} " +
                $"width {strokeWidth} secondary {secondarySize} rotation {rotationRadians} {(diameterIsInPixels ? "pixels" : "world units")}");

        public void DrawLineArrow(Line line, Color color, int thickness, double size) =>
            Record($"arrow {line.From} to {line.To} colour {Rgb(color)} thickness {thickness} head {size}");
    }
}
