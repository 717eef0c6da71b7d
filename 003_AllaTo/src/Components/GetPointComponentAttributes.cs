/*
 * Default component attributes whose constructor accepts only a GetPointComponent owner; no canvas
 * behaviour is changed.
 */
using GH_IO.Serialization;

using Grasshopper.GUI;
using Grasshopper.GUI.Canvas;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Attributes;

using Rhino.Geometry;

using System.Windows.Forms;

namespace AllaTo.Components
{
    public class GetPointComponentAttributes : GH_ComponentAttributes
    {
        public GetPointComponentAttributes(GetPointComponent owner) : base(owner)
        {
        }
    }
}
