/*
 * Provides a Tekla link component with no inputs, outputs or solving, whose context menu opens on
 * a plain left click. The attributes class tracks a left press that no mouse movement follows. On
 * release it sends a synthetic right click at the cursor through the Win32 mouse_event call, so
 * the canvas receives a right click. The component replaces the standard menu with its name, the
 * Tekla items from GrasshopperUIModifier and help, and closes the menu when Delete is pressed.
 */
using Grasshopper.GUI;
using Grasshopper.GUI.Canvas;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Attributes;
using Rhino.Geometry;
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using AllaTo.Tools;

namespace AllaTo.Components
{
  public class TeklaLinkControlComponentAttributes : GH_ComponentAttributes
  {
    [DllImport("user32.dll", CharSet = CharSet.Auto, CallingConvention = CallingConvention.StdCall)]
    public static extern void mouse_event(uint dwFlags, uint dx, uint dy, uint cButtons, uint dwExtraInfo);

    private const int MOUSEEVENTF_LEFTDOWN = 0x02;
    private const int MOUSEEVENTF_LEFTUP = 0x04;
    private const int MOUSEEVENTF_RIGHTDOWN = 0x08;
    private const int MOUSEEVENTF_RIGHTUP = 0x10;

    private bool _isPerformingLeftClick;

    public void DoMouseClick()
    {
      
    }

    public TeklaLinkControlComponentAttributes(TeklaLinkControlComponent owner) : base(owner) { }

    public override GH_ObjectResponse RespondToMouseDoubleClick(GH_Canvas sender, GH_CanvasMouseEvent e)
    {
      // Double-clicking inside the content box opens the properties; a double-click anywhere else
      // is ignored.
      if (ContentBox.Contains(e.CanvasLocation))
      {
        return GH_ObjectResponse.Properties;
      }
      else
      {
        return GH_ObjectResponse.Ignore;
      }
    }

    public override GH_ObjectResponse RespondToMouseDown(GH_Canvas sender, GH_CanvasMouseEvent e)
    {
      if (e.Button == MouseButtons.Left)
      {
        _isPerformingLeftClick = true;
      }
      return base.RespondToMouseDown(sender, e);
    }
    public override GH_ObjectResponse RespondToMouseMove(GH_Canvas sender, GH_CanvasMouseEvent e)
    {
      // Any movement, including a drag after pressing, clears the pending click, so dragging the
      // component does not open the menu.
      _isPerformingLeftClick = false;
      return base.RespondToMouseMove(sender, e);
    }

    public override GH_ObjectResponse RespondToMouseUp(GH_Canvas sender, GH_CanvasMouseEvent e)
    {      
      // Only a left release that follows a left press with no movement in between counts as a
      // click.
      if (e.Button == MouseButtons.Left && _isPerformingLeftClick)
      {
        uint X = (uint)Cursor.Position.X;
        uint Y = (uint)Cursor.Position.Y;

        // simulate a right click at the cursor position
        mouse_event(MOUSEEVENTF_RIGHTDOWN | MOUSEEVENTF_RIGHTUP, X, Y, 0, 0);

        // Cleared so that a later release without a new press does not fire again.
        _isPerformingLeftClick = false;
      }
      return base.RespondToMouseUp(sender, e);      
    }


    public override bool Selected
    {
      get
      {
        return base.Selected;
      }
      set
      {
        base.Selected = value;
      }
    }
  }
  public abstract class TeklaLinkControlComponent : TeklaComponentBase
  {
    public TeklaLinkControlComponent() : base(ParamInfos.TeklaLinkControl) { }
    public override void CreateAttributes()
    {

      // Installs the click-to-menu attributes in place of the default ones.
      m_attributes = new TeklaLinkControlComponentAttributes(this);
    }
    public override bool AppendMenuItems(ToolStripDropDown menu)
    {
      // The handler is subscribed each time the menu is built; it closes the dropdown when Delete
      // is pressed.
      menu.PreviewKeyDown += new PreviewKeyDownEventHandler(Menu_PreviewKeyDown);
      Menu_AppendObjectNameEx(menu);
      menu.Items.AddRange(GrasshopperUIModifier.GetTeklaMenuItems());
      GH_DocumentObject.Menu_AppendSeparator(menu);
      Menu_AppendObjectHelp(menu);

      // Returning true tells Grasshopper the menu is already filled, so the default items are not
      // added.
      return true;
    }
    public override void AppendAdditionalMenuItems(ToolStripDropDown menu)
    {
      base.AppendAdditionalMenuItems(menu);
    }








    private void Menu_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
    {
      if (e.KeyCode == System.Windows.Forms.Keys.Delete)
      {
        (sender as ToolStripDropDown).Close();
      }
    }

    #region Inputs/Outputs
    protected override void RegisterInputParams(GH_InputParamManager pManager) { }
    protected override void RegisterOutputParams(GH_OutputParamManager pManager) { }
    #endregion
    #region Solver
    protected override void SolveInstance(IGH_DataAccess DA) { }
    #endregion


    #region Icon
    /// <summary>
    /// The Tekla icon resource is drawn at 24x24 and converted to a bitmap each time the property
    /// is read.
    /// </summary>
    protected override System.Drawing.Bitmap Icon =>
    new System.Drawing.Icon(Properties.Resources.TeklaStructuresIcon, new Size(24, 24)).ToBitmap();
    #endregion
  }
}
