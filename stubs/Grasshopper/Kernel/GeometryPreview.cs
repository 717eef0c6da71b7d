// Stand-in for the host SDK's preview and baking of geometric data: what goo draws and bakes, and a
// component's default drawing of its outputs.
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Grasshopper.Kernel.Types;
using Rhino.Display;
using Rhino.Geometry;

namespace Grasshopper.Kernel
{
    /// <summary>Data that can draw itself in a viewport.</summary>
    public partial interface IGH_PreviewData
    {
        BoundingBox ClippingBox { get; }
        void DrawViewportWires(GH_PreviewWireArgs args);
        void DrawViewportMeshes(GH_PreviewMeshArgs args);
    }

    public partial class GH_PreviewWireArgs
    {
        public GH_PreviewWireArgs(RhinoViewport viewport, DisplayPipeline pipeline, Color color, int thickness)
        { Viewport = viewport; Pipeline = pipeline; Color = color; Thickness = thickness; }
        public RhinoViewport Viewport { get; }
        public DisplayPipeline Pipeline { get; }
        public Color Color { get; }
        public int Thickness { get; }
    }

    public partial class GH_PreviewMeshArgs
    {
        public GH_PreviewMeshArgs(RhinoViewport viewport, DisplayPipeline pipeline, DisplayMaterial material)
        { Viewport = viewport; Pipeline = pipeline; Material = material; }
        public RhinoViewport Viewport { get; }
        public DisplayPipeline Pipeline { get; }
        public DisplayMaterial Material { get; }
    }

    /// <summary>A component previews the drawable items of its outputs, in the selection colours when selected.</summary>
    public abstract partial class GH_Component
    {
        IEnumerable<IGH_PreviewData> PreviewItems() =>
            Hidden ? Enumerable.Empty<IGH_PreviewData>() : Params.Output.SelectMany(p => p.VolatileData.AllData(true)).OfType<IGH_PreviewData>();
        bool IsSelected => Attributes?.Selected ?? false;

        public virtual BoundingBox ClippingBox
        {
            get
            {
                var box = BoundingBox.Empty;
                foreach (var item in PreviewItems()) box.Union(item.ClippingBox);
                return box;
            }
        }

        public virtual void DrawViewportWires(IGH_PreviewArgs args)
        {
            var wires = new GH_PreviewWireArgs(args.Viewport, args.Display, IsSelected ? args.WireColour_Selected : args.WireColour, args.DefaultCurveThickness);
            foreach (var item in PreviewItems()) item.DrawViewportWires(wires);
        }

        public virtual void DrawViewportMeshes(IGH_PreviewArgs args)
        {
            var meshes = new GH_PreviewMeshArgs(args.Viewport, args.Display, IsSelected ? args.ShadeMaterial_Selected : args.ShadeMaterial);
            foreach (var item in PreviewItems()) item.DrawViewportMeshes(meshes);
        }
    }
}
