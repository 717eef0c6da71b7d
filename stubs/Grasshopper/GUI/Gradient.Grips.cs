// Stand-in for the host SDK's colour gradient: a grip with one colour below and another above its parameter.
using System.Collections.Generic;
using System.Drawing;

namespace Grasshopper.GUI.Gradient
{
    public partial class GH_Gradient
    {
        /// <summary>Two grips at t, the lower colour first, so the blend jumps from one to the other at t.</summary>
        public void AddGrip(double t, Color colourLeft, Color colourRight)
        {
            AddGrip(t, colourLeft);
            _grips.Insert(_grips.FindLastIndex(g => g.Key <= t) + 1, new KeyValuePair<double, Color>(t, colourRight));
        }
    }
}
