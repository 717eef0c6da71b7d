// Stand-in for the host SDK: help remarks with text and frame colours (the plain formatter keeps the text).
namespace Grasshopper.GUI.HTML
{
    public partial class GH_HtmlFormatter
    {
        public void AddRemark(string remark, GH_HtmlFormatterPalette text, GH_HtmlFormatterPalette frame) => AddRemark(remark);
    }
}
