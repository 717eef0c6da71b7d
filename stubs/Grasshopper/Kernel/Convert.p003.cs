// Stand-in for the host SDK: rounding a float rectangle to whole pixels.
using System.Drawing;

namespace Grasshopper.Kernel
{
    public static partial class GH_Convert
    {
        public static Rectangle ToRectangle(RectangleF rectangle) => Rectangle.Round(rectangle);
    }
}
