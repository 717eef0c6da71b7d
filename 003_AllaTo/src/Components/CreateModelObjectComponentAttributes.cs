/*
 * Canvas attributes for the model-object component that link user actions to its objects: a
 * double-click inside the content box asks the owner to regenerate them, and selection changes
 * highlight or unhighlight them.
 */
using System.Linq;
using Grasshopper.GUI;
using Grasshopper.GUI.Canvas;
using Grasshopper.Kernel.Attributes;

namespace AllaTo.Components
{
    public class CreateModelObjectComponentAttributes : GH_ComponentAttributes
    {
        public CreateModelObjectComponentAttributes(CreateModelObjectComponent owner) : base(owner) { }

        public override GH_ObjectResponse RespondToMouseDoubleClick(
            GH_Canvas sender, GH_CanvasMouseEvent e)
        {
            if (ContentBox.Contains(e.CanvasLocation))
            {
                (Owner as CreateModelObjectComponent).RegenerateObjects();
                return GH_ObjectResponse.Handled;
            }
            return GH_ObjectResponse.Ignore;
        }

        public override bool Selected
        {
            get => base.Selected;
            set
            {
                // Only a real change of selection toggles highlighting, so setting the same value
                // again does nothing extra; the base setter still runs in every case.
                if (value != Selected)
                {
                    var modelObj = (Owner as CreateModelObjectComponent);
                    if (value)
                        modelObj.HighlightObjects();
                    else
                        modelObj.UnHighlightObjects();
                }
                base.Selected = value;
            }
        }


    }
}
