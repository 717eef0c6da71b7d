/*
 * Intersects two lines and outputs the parameter on each line together with the point that each
 * parameter gives. Invalid lines stop the solve without a message. Parallel or antiparallel lines
 * are rejected with a warning before any intersection is tried, and a failed intersection also
 * gives a warning.
 */
using System;
using Rhino.Geometry;
using Grasshopper.Kernel;
using Rhino.Geometry.Intersect;

namespace CurveComponents
{
  /// <summary>Finds intersection events between two lines.</summary>
  public class Component_LineLineIntersection : GH_Component
  {
    #region Component_LineLineIntersection class

    public Component_LineLineIntersection() : base("直线|直线", "LLX",
      "解算两条直线的交叉结果", "Intersect", "Mathematical") {}

    #endregion

    #region interface methods

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddLineParameter("直线1", "A", "交叉的第一条直线", GH_ParamAccess.item);
      pManager.AddLineParameter("直线2", "B", "交叉的第二条直线", GH_ParamAccess.item);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddNumberParameter("参数A", "tA", "直线A上的参数", GH_ParamAccess.item);
      pManager.AddNumberParameter("参数B", "tB", "直线B上的参数", GH_ParamAccess.item);
      pManager.AddPointParameter("点A", "pA", "直线A上的点", GH_ParamAccess.item);
      pManager.AddPointParameter("点B", "pB", "直线B上的点", GH_ParamAccess.item);
    }

    #endregion

    #region component interface

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      var lineA = Line.Unset;
      var lineB = Line.Unset;
      if (!DA.GetData(0, ref lineA)) //obtain the first line
        return;
      if (!DA.GetData(1, ref lineB)) //obtain the second line
        return;

      if (!lineA.IsValid)
        return;
      if (!lineB.IsValid)
        return;

      // IsParallelTo returns 1 for parallel, -1 for antiparallel and 0 otherwise; the angle
      // tolerance is 0.01 degrees converted to radians, about 0.000175.
      if (lineA.Direction.IsParallelTo(lineB.Direction, Rhino.RhinoMath.ToRadians(0.01)) != 0)
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "直线是(反)平行的，不能相交");
        return;
      }
      if (Intersection.LineLine(lineA, lineB, out var parA, out var parB))
      {
        DA.SetData(0, parA);
        DA.SetData(1, parB);
        // Each point is evaluated on its own line from its own parameter, so pA and pB coincide
        // only where the lines truly meet.
        DA.SetData(2, lineA.PointAt(parA));
        DA.SetData(3, lineB.PointAt(parB));
      }
      else
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "直线不能相交");
    }
    #endregion

    #region object model

    /// <summary>
    /// Overrides the exposure property.
    /// </summary>
    public override GH_Exposure Exposure => GH_Exposure.primary;

    /// <summary>
    /// Provides an Icon for the component.
    /// </summary>
    protected override System.Drawing.Bitmap Icon => Properties.Resources.LineLineIntersection_24x24;

    /// <summary>
    /// Represents the component.
    /// </summary>
    public override Guid ComponentGuid => new Guid("{6D4B82A7-8C1D-4bec-AF7B-CA321BA4BEB1}");

    #endregion
  }
}
