// Stand-in for the geometry library's display: sprites, point lists for sprites, arrows and circles,
// each recorded as text like the rest of the display.
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Rhino.Geometry;

namespace Rhino.Display
{
    public partial class DisplayBitmap
    {
        public DisplayBitmap(Bitmap bitmap) { Bitmap = bitmap; }
        public Bitmap Bitmap { get; }
    }

    /// <summary>Points and their colours to be drawn as sprites.</summary>
    public partial class DisplayBitmapDrawList
    {
        public int MaximumCachedSortLists { get; set; }
        public Point3d[] Points { get; private set; } = new Point3d[0];
        public Color[] Colors { get; private set; } = new Color[0];
        public void SetPoints(IEnumerable<Point3d> points, IEnumerable<Color> colors)
        {
            Points = points.ToArray();
            Colors = colors.ToArray();
        }
    }

    public partial class DisplayPipeline
    {
        public bool SupportsShading { get; set; } = true;
        static string C(Color c) => $"{c.A},{c.R},{c.G},{c.B}";

        /// <summary>
        /// The bitmap argument is ignored here and only positions and colours are logged, whereas
        /// RhinoCommon draws that bitmap at each point.
        /// </summary>
        public void DrawSprites(DisplayBitmap bitmap, DisplayBitmapDrawList items, float size, bool sizesInWorldSpace)
        {
            Record($"{items.Points.Length} sprites, size {size}{(sizesInWorldSpace ? " (world)" : "")}");
            for (int i = 0; i < items.Points.Length; i++) Record($"  sprite at {items.Points[i]} colour {C(items.Colors[i])}");
        }
        public void DrawArrow(Line line, Color color) => Record($"arrow {line.From} to {line.To} colour {C(color)}");
        public void DrawArrow(Line line, Color color, double screenSize, double relativeSize) =>
            Record($"arrow {line.From} to {line.To} colour {C(color)} head screen {screenSize} relative {relativeSize}");
        public void DrawCircle(Circle circle, Color color, int thickness) =>
            Record($"circle at {circle.Center} radius {circle.Radius} colour {C(color)} thickness {thickness}");
    }
}
