// Stand-in for the host SDK's editor window: a plain form with a main menu. It runs no message loop
// of its own, so work handed to it runs at once on the caller's thread, one call at a time.
using System;
using System.Windows.Forms;

namespace Grasshopper.GUI
{
    public partial class GH_DocumentEditor
    {
        public GH_DocumentEditor()
        {
            MainMenuStrip = new MenuStrip();
            Controls.Add(MainMenuStrip);
        }
        public new bool InvokeRequired => false;
        public new object Invoke(Delegate method) { lock (this) return method.DynamicInvoke(); }
    }
}
