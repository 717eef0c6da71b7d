// Stand-in for the host SDK's viewport preview: the arguments a drawing call gets. The display
// itself is the geometry library's display stand-in, which records what it is asked to draw.
using Rhino.Display;
using Rhino.Geometry;

namespace Grasshopper.Kernel
{
    public partial interface IGH_PreviewObject
    {
        bool Hidden { get; set; }
        bool IsPreviewCapable { get; }
        BoundingBox ClippingBox { get; }
        void DrawViewportWires(IGH_PreviewArgs args);
        void DrawViewportMeshes(IGH_PreviewArgs args);
    }

    public partial interface IGH_PreviewArgs
    {
        DisplayPipeline Display { get; }
        RhinoViewport Viewport { get; }
        System.Drawing.Color WireColour { get; }
        System.Drawing.Color WireColour_Selected { get; }
        DisplayMaterial ShadeMaterial { get; }
        DisplayMaterial ShadeMaterial_Selected { get; }
        int DefaultCurveThickness { get; }
    }

    /// <summary>The arguments the host example passes to a component's drawing calls.</summary>
    public partial class GH_PreviewArgs : IGH_PreviewArgs
    {
        public GH_PreviewArgs(DisplayPipeline display) { Display = display; }
        public DisplayPipeline Display { get; }
        public RhinoViewport Viewport { get; } = new RhinoViewport();
        public System.Drawing.Color WireColour => System.Drawing.Color.FromArgb(150, 0, 0);
        public System.Drawing.Color WireColour_Selected => System.Drawing.Color.FromArgb(0, 150, 0);
        public DisplayMaterial ShadeMaterial { get; } = new DisplayMaterial(System.Drawing.Color.FromArgb(150, 0, 0));
        public DisplayMaterial ShadeMaterial_Selected { get; } = new DisplayMaterial(System.Drawing.Color.FromArgb(0, 150, 0));
        public int DefaultCurveThickness => 2;
    }
}
