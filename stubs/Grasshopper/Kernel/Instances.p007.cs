// Stand-in for the host SDK: canvas and viewport redraws (no canvas or viewport here: nothing to redraw).
namespace Grasshopper
{
    public static partial class Instances
    {
        public static void RedrawAll() { }
        public static void InvalidateCanvas() { }
    }
}
