// Stand-in for the host SDK: a control hosted as a menu item, with its enabled state and width.
using System.Windows.Forms;

namespace Grasshopper.Kernel
{
    public abstract partial class GH_DocumentObject
    {
        public static ToolStripControlHost Menu_AppendCustomItem(ToolStrip menu, Control control, KeyEventHandler keyDown, bool enabled, int width, bool lockWidth)
        {
            var host = Menu_AppendCustomItem(menu, control);
            host.Enabled = enabled;
            host.Width = width;
            if (keyDown != null) control.KeyDown += keyDown;
            return host;
        }
    }
}
