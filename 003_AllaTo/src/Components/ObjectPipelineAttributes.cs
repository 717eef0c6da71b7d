/*
 * Gives ObjectPipeline components custom canvas behaviour: a double-click refreshes their model
 * objects, and selecting or deselecting them highlights or clears the highlight of those objects.
 */
using Grasshopper.GUI;
using Grasshopper.GUI.Canvas;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Parameters;
using AllaTo.Tools;

namespace AllaTo.Components
{
    public class ObjectPipelineAttributes : Grasshopper.Kernel.Attributes.GH_ComponentAttributes
    {
        public ObjectPipelineAttributes(ObjectPipeline owner) : base(owner)
        { }
        public override GH_ObjectResponse RespondToMouseDoubleClick(GH_Canvas sender, GH_CanvasMouseEvent e)
        {
            (this.Owner as ObjectPipeline).RefreshModelObjects();

            // Release ends the mouse interaction once the refresh has been requested.
            return GH_ObjectResponse.Release;
        }
        public override bool Selected
        {
            get => base.Selected;
            set
            {
                // Highlighting runs only when the selection actually changes, and before the base
                // flag is updated, so setting the same value again does nothing extra.
                if (value != Selected)
                {
                    var comp = this.Owner as ObjectPipeline;
                    if (value)
                    {
                        comp.HighlightObjects();
                    }
                    else
                    {
                        comp.UnHighlightObjects();
                    }
                }
                base.Selected = value;
            }
        }
    }
}
