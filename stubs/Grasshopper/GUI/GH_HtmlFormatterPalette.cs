// Stand-in for the host SDK: colours of help remarks.
namespace Grasshopper.GUI.HTML
{
    public enum GH_HtmlFormatterPalette { Black, Red }
}
