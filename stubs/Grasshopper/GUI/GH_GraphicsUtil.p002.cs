// Stand-in for the host SDK's drawing helpers: colour scaling.
using System;
using System.Drawing;

namespace Grasshopper.GUI
{
    public static partial class GH_GraphicsUtil
    {
        /// <summary>Each of red, green and blue multiplied by factor, kept within 0..255.</summary>
        public static Color ScaleColour(Color c, double factor)
        {
            int S(int x) => Math.Max(0, Math.Min(255, (int)Math.Round(x * factor)));
            return Color.FromArgb(c.A, S(c.R), S(c.G), S(c.B));
        }
    }
}
