/*
 * Canvas attributes that link canvas actions on a Tekla model-object parameter to the Tekla model.
 * A double-click asks the owner to refresh its model objects and reports the event as handled.
 * Selecting highlights the owner's objects, and deselecting removes the highlight. These calls run
 * only when the selection state actually changes, before the base value is updated.
 */
using Grasshopper.Kernel.Attributes;
using Grasshopper.GUI.Canvas;
using Grasshopper.GUI;

namespace AllaTo.Types
{
    public class TeklaModelObjectParamAttributes : GH_FloatingParamAttributes
    {
        public TeklaModelObjectParamAttributes(TeklaModelObjectParam owner) : base(owner)
        { }
        public override GH_ObjectResponse RespondToMouseDoubleClick(GH_Canvas sender, GH_CanvasMouseEvent e)
        {
            (Owner as TeklaModelObjectParam).RefreshModelObjects();
            return GH_ObjectResponse.Handled;
        }
        public override bool Selected
        {
            get
            {
                return base.Selected;
            }
            set
            {
                if (value != Selected)
                {
                    var owner = Owner as TeklaModelObjectParam;
                    if (value)
                    {
                        owner.HighlightObjects();
                    }
                    else
                    {
                        owner.UnHighlightObjects();
                    }
                }
                base.Selected = value;
            }
        }
    }
}
