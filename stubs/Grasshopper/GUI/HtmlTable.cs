// Stand-in for the host SDK's GUI pieces used from component code: HTML help tables and the
// prudery setting.
using System;
using System.Text;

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

namespace Grasshopper
{
    public enum GH_PruderyFilter { None, Low, Medium, High, Extreme }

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
