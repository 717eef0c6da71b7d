// Stand-in for the host SDK: a control hosted as a menu item.
using System.Windows.Forms;

namespace Grasshopper.Kernel
{
    public abstract partial class GH_DocumentObject
    {
        public static ToolStripItem Menu_AppendCustomItem(ToolStrip menu, Control item, KeyEventHandler keyDown, bool enabled, int width, bool lockWidth)
        {
            var host = new ToolStripControlHost(item) { Enabled = enabled, Width = width };
            if (keyDown != null) item.KeyDown += keyDown;
            menu.Items.Add(host);
            return host;
        }
    }
}
