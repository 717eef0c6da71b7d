using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Types.Transforms;
using Rhino.Geometry;
using Rhino.RTree;

namespace LinearXForms
{
  public partial class Component_MoveAwayFrom
  {
    /// <summary>
    /// The point of the emitter closest to the given point: the point itself, the closest point on
    /// a line, plane, curve, surface, brep or mesh; for other geometry the centre of its box.
    /// </summary>
    private static Point3d FindRepelPoint(IGH_GeometricGoo emitter, Point3d point)
    {
      switch (emitter.ScriptVariable())
      {
        case Point3d p: return p;
        case Line l: return l.ClosestPoint(point, true);
        case Plane pl: return pl.ClosestPoint(point);
        case Curve c: return c.ClosestPoint(point, out double t) ? c.PointAt(t) : c.PointAtStart;
        case Surface s: return s.ClosestPoint(point);
        case Brep b: return b.ClosestPoint(point);
        case Mesh m: return m.ClosestPoint(point);
      }
      return emitter.Boundingbox.Center;
    }
  }

  #region Speaker

  //           _====_
  //
  // _[]_____/_o 0_o_\_
  // .       [__|      ;
  //        |  | O O O|
  //         \_/____O_/
  //          |  |__|__|
  //          |__|__|__|

  #endregion Speaker
}
