// Stand-in for the host SDK: the members the curve components call beyond the core (angle tolerance, bake, null counts,
// solution phase and branch paths through the interfaces, trimming trees, wires by parameter display, point style).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Grasshopper.GUI.Canvas;
using Grasshopper.Kernel.Data;

namespace Grasshopper.Kernel
{
    public abstract partial class GH_Component
    {
        // the angle tolerance of the (stand-in) document, one degree in radians
        public static double DocumentAngleTolerance() => Math.PI / 180.0;
    }

    public static partial class GH_DataAccessUtil
    {
        public static bool Util_EnsureNonNullCount<T>(this IGH_DataAccess da, List<T> list, int count) => list != null && list.Count(x => x != null) >= count;
    }

    public partial interface IGH_Param { GH_SolutionPhase Phase { get; set; } }

    public abstract partial class GH_Attributes<T>
    {
        /// <summary>Wires are drawn by the canvas; without one there is nothing to draw.</summary>
        protected void RenderIncomingWires(GH_Painter painter, IEnumerable<IGH_Param> sources, GH_ParamWireDisplay style) { }
    }
}

namespace Grasshopper.Kernel.Data
{
    public partial interface IGH_Structure { GH_Path get_Path(int index); }

    public partial class GH_Structure<T>
    {
        public void TrimExcess() { foreach (var b in _data.Values) b.TrimExcess(); }
    }
}

namespace Grasshopper
{
    public static partial class CentralSettings
    {
        public static Rhino.Display.PointStyle PreviewPointStyle { get; set; } = Rhino.Display.PointStyle.Cross;
    }
}
