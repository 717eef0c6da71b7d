// Stand-in for the host SDK's editor window: a plain form with a main menu. Work handed to it
// (Invoke) runs on the thread that owns it, through that thread's message loop, as the host's
// window thread does; the host example runs that loop.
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
    }
}
