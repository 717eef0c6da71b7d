/*
 * Adds canvas behaviour to GetModelObjectComponent: a double-click on the component body forces a
 * recompute, and selecting or deselecting it on the canvas turns model highlighting on or off
 * through the owner.
 */
using GH_IO.Serialization;

using Grasshopper.GUI;
using Grasshopper.GUI.Canvas;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Attributes;

using Rhino.Geometry;

using System;
using System.Linq;
using System.Windows.Forms;

namespace AllaTo.Components
{
    public class GetModelObjectComponentAttributes : GH_ComponentAttributes
    {
        public GetModelObjectComponentAttributes(GetModelObjectComponent owner) : base(owner)
        {
        }

        public override GH_ObjectResponse RespondToMouseDoubleClick(GH_Canvas sender, GH_CanvasMouseEvent e)
        {
            // Clicks outside the content box return Ignore so the canvas handles them normally;
            // ExpireSolution(true) schedules a new solution right away.
            if (ContentBox.Contains(e.CanvasLocation))
            {
                GetModelObjectComponent owner = Owner as GetModelObjectComponent;
                owner.ExpireSolution(true);
                return GH_ObjectResponse.Handled;
            }
            return GH_ObjectResponse.Ignore;
        }

        public override bool Selected
        {
            get
            {
                return base.Selected;
            }
            set
            {
                // Highlighting runs only when the selection state actually changes, and before
                // base stores the new value, so setting the same value again does not highlight
                // twice.
                if (value != Selected)
                {
                    GetModelObjectComponent component = Owner as GetModelObjectComponent;
                    if (value)
                        component.HighlightObjects();
                    else
                        component.UnHighlightObjects();
                }
                base.Selected = value;
            }
        }
    }
}
