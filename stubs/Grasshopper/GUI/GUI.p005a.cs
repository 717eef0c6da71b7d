// Stand-in for the host SDK's GUI pieces used from component code: the menu text box, HTML help
// tables, the shared canvas and the prudery setting.
using System;
using System.Text;
using System.Windows.Forms;

namespace Grasshopper.GUI
{
    /// <summary>A text box in a context menu; each edit of its text calls the key handler.</summary>
    public partial class GH_MenuTextBox : ToolStripTextBox
    {
        public delegate void KeyDownEventHandler(GH_MenuTextBox sender, KeyEventArgs e);
        public delegate void TextChangedEventHandler(GH_MenuTextBox sender, string text);

        public GH_MenuTextBox(ToolStripDropDown menu, string text, bool lockOnFocus)
        {
            Text = text ?? string.Empty;
            menu.Items.Add(this);
        }

        internal void Hook(KeyDownEventHandler keyDown, TextChangedEventHandler textChanged)
        {
            base.TextChanged += (s, e) =>
            {
                keyDown?.Invoke(this, new KeyEventArgs(Keys.None));
                textChanged?.Invoke(this, Text);
            };
        }
    }
}

namespace Grasshopper.GUI.HTML
{
    /// <summary>A table of text cells written as HTML.</summary>
    public partial class GH_HtmlTable
    {
        public GH_HtmlTable(int rows, int columns, bool header) { Content = new string[rows, columns]; Header = header; }
        public string[,] Content { get; }
        public bool Header { get; }
        public string FormatHtml()
        {
            var sb = new StringBuilder("<table>");
            for (int r = 0; r < Content.GetLength(0); r++)
            {
                var tag = Header && r == 0 ? "th" : "td";
                sb.Append("<tr>");
                for (int c = 0; c < Content.GetLength(1); c++) sb.Append($"<{tag}>{Content[r, c]}</{tag}>");
                sb.Append("</tr>");
            }
            return sb.Append("</table>").ToString();
        }
    }
}

namespace Grasshopper.GUI.Canvas
{
    /// <summary>The canvas; there is none here, so Instances.ActiveCanvas stays null.</summary>
    public partial class GH_Canvas
    {
        public void ScheduleRegen(int delay) { }
    }
}

namespace Grasshopper
{
    public enum GH_PruderyFilter { None, Low, Medium, High, Extreme }

    public static partial class Instances
    {
        public static GUI.Canvas.GH_Canvas ActiveCanvas => null;
    }

    public static partial class CentralSettings
    {
        static GH_PruderyFilter _prudery = GH_PruderyFilter.Medium;
        public delegate void PruderyLevelChangedEventHandler();
        public static event PruderyLevelChangedEventHandler PruderyLevelChanged;
        public static GH_PruderyFilter PruderyLevel
        {
            get => _prudery;
            set { if (_prudery == value) return; _prudery = value; PruderyLevelChanged?.Invoke(); }
        }
    }
}

namespace Grasshopper.Kernel
{
    public abstract partial class GH_DocumentObject
    {
        public static GUI.GH_MenuTextBox Menu_AppendTextItem(ToolStripDropDown menu, string text,
            GUI.GH_MenuTextBox.KeyDownEventHandler keydown, GUI.GH_MenuTextBox.TextChangedEventHandler textchanged, bool lockOnFocus)
        {
            var box = new GUI.GH_MenuTextBox(menu, text, lockOnFocus);
            box.Hook(keydown, textchanged);
            return box;
        }
    }
}
