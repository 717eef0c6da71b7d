/*
 * Double-clicking inside the component's body calls PickFromCatalog on the owning
 * MaterialCatalogComponent. Double-clicks outside ContentBox are left to Grasshopper's default
 * handling.
 */
using System;
using System.Linq;
using GH_IO.Serialization;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Attributes;
using Grasshopper.GUI.Canvas;
using Grasshopper.GUI;
using Grasshopper.Kernel.Types;
using AllaTo.Tools;
//using AllaTo.UI;
using Grasshopper.Kernel.Special;
using Tekla.Structures.Model.UI;
using Grasshopper.Kernel.Parameters;
using System.Windows.Forms;

namespace AllaTo.Components
{
    public class MaterialCatalogComponentAttributes : GH_ComponentAttributes
    {
       public MaterialCatalogComponentAttributes(MaterialCatalogComponent owner)
            : base(owner)
        {
        }
        public override GH_ObjectResponse RespondToMouseDoubleClick(GH_Canvas sender, GH_CanvasMouseEvent e)
        {
            // ContentBox is the test area, so a double-click elsewhere on the component returns
            // Ignore and is not consumed.
            if (ContentBox.Contains(e.CanvasLocation))
            {

                MaterialCatalogComponent owner = Owner as MaterialCatalogComponent;

                owner.PickFromCatalog();

                // Returning Handled marks the event as consumed, which stops the canvas from
                // running its own double-click behaviour.
                return GH_ObjectResponse.Handled;
            }
            return GH_ObjectResponse.Ignore;
        }
    }
}
