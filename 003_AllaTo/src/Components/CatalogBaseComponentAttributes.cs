/*
 * Canvas attributes that turn a double-click inside a catalog component's content box into a call
 * to its PickFromCatalog method. Double-clicks anywhere else are ignored and left to other
 * handlers.
 */
using Grasshopper.GUI;
using Grasshopper.GUI.Canvas;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Attributes;
using System;
using System.Linq;


namespace AllaTo.Components
{
  public class CatalogBaseComponentAttributes : GH_ComponentAttributes
  {
    public CatalogBaseComponentAttributes(CatalogBaseComponent owner) : base(owner) { }

    public override GH_ObjectResponse RespondToMouseDoubleClick(GH_Canvas sender, GH_CanvasMouseEvent e)
    {
      if (ContentBox.Contains(e.CanvasLocation))
      {
        (Owner as CatalogBaseComponent).PickFromCatalog();
        return GH_ObjectResponse.Handled;
      }
      return GH_ObjectResponse.Ignore;
    }
  }
}
