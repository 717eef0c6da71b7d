// Stand-in for the host SDK's preview and baking of geometric data: what goo draws and bakes, and a
// component's default drawing of its outputs.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Grasshopper.Kernel.Types;
using Rhino;
using Rhino.Display;
using Rhino.DocObjects;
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
    public partial interface IGH_BakeAwareObject
    {
        void BakeGeometry(RhinoDoc doc, List<Guid> obj_ids);
        void BakeGeometry(RhinoDoc doc, ObjectAttributes att, List<Guid> obj_ids);
    }

    public abstract partial class GH_Component : IGH_BakeAwareObject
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

        /// <summary>Adds the bakeable items of the outputs to the document.</summary>
        public virtual void BakeGeometry(RhinoDoc doc, List<Guid> obj_ids) => BakeGeometry(doc, null, obj_ids);
        public virtual void BakeGeometry(RhinoDoc doc, ObjectAttributes att, List<Guid> obj_ids)
        {
            foreach (var item in Params.Output.SelectMany(p => p.VolatileData.AllData(true)).OfType<IGH_BakeAwareData>())
                if (item.BakeGeometry(doc, att, out var id)) obj_ids.Add(id);
        }
    }
}
