// Stand-in for the geometry library's document: the host example has no open document.
namespace Rhino
{
    public partial class RhinoDoc
    {
        public static RhinoDoc ActiveDoc { get; set; }
        public ViewTable Views { get; } = new ViewTable();
    }

    /// <summary>No viewports here: a redraw does nothing.</summary>
    public partial class ViewTable
    {
        public void Redraw() { }
    }
}
