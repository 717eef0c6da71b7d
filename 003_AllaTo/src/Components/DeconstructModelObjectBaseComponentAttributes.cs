/*
 * Canvas attributes for a deconstruct component that pass two user actions back to their owner. A
 * double-click inside the body refreshes the owner's model-object input. Changes to selection
 * highlight or unhighlight the owner's objects.
 */
using System;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Geometry;
using Grasshopper.Kernel.Types;
using AllaTo.Properties;
using AllaTo.Tools;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;
using Tekla.Structures.Model.UI;

namespace AllaTo.Components
{
    public class DeconstructModelObjectBaseComponentAttributes : Grasshopper.Kernel.Attributes.GH_ComponentAttributes
    {
        public DeconstructModelObjectBaseComponentAttributes(DeconstructModelObjectBaseComponent owner) : base(owner)
        { }

        public override Grasshopper.GUI.Canvas.GH_ObjectResponse RespondToMouseDoubleClick(Grasshopper.GUI.Canvas.GH_Canvas sender, Grasshopper.GUI.GH_CanvasMouseEvent e)
        {
            // Only clicks within the content box are handled; anywhere else returns Ignore and
            // leaves the event to other handlers.
            if (ContentBox.Contains(e.CanvasLocation))
            {
                ((DeconstructModelObjectBaseComponent)base.Owner).RefreshModelObjectInput();
                return Grasshopper.GUI.Canvas.GH_ObjectResponse.Handled;
            }

            return Grasshopper.GUI.Canvas.GH_ObjectResponse.Ignore;
        }

        public override bool Selected
        {
            get
            {
                return base.Selected;
            }
            set
            {
                // The old state is read before base.Selected is assigned, so highlighting runs
                // only on a real change and repeated sets of the same value do nothing.
                var selected = base.Selected;

                if (value != selected)
                {
                    // The constructor accepts only a DeconstructModelObjectBaseComponent owner, so
                    // this cast matches that type.
                    var owner = Owner as DeconstructModelObjectBaseComponent;
                    if (value)
                    {
                        owner.HighlightObjects();
                    }
                    else
                    {
                        owner.UnHighlightObjects();
                    }
                }
                // The base state is updated last and unconditionally, after any highlight call.
                base.Selected = value;
            }
        }
    }
}
