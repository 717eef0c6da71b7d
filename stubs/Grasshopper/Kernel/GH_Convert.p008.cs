// Stand-in for the host SDK: snapping canvas coordinates to whole pixels.
using System;
using System.Drawing;

namespace Grasshopper.Kernel
{
    public static partial class GH_Convert
    {
        public static Point ToPoint(PointF p) => new Point((int)Math.Round(p.X), (int)Math.Round(p.Y));
        public static Rectangle ToRectangle(RectangleF r) => Rectangle.Round(r);
    }
}
