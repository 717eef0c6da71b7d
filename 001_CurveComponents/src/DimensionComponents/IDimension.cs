/*
 * Declares bakeable geometry that reports its bounds, remaps from one plane to another and draws
 * itself in a viewport in a given colour.
 */
using Grasshopper.Kernel;
using Rhino.Display;
using Rhino.Geometry;

namespace DimensionComponents
{
  public interface IDimension : IGH_BakeAwareData
  {
    BoundingBox BoundingBox { get; }

    void Remap(Plane fromPlane, Plane toPlane);
    void Draw(DisplayPipeline display, RhinoViewport viewport, System.Drawing.Color color);
  }
}
