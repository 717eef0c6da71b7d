/*
 * Hidden variant of the curve–line intersection that writes single-item outputs and no count. It
 * checks both inputs, extends the line through the curve's accurate bounding box, and intersects
 * with the document tolerance and twice that as the overlap tolerance. For each event it writes
 * the midpoint between the curve-side and line-side points, together with the curve parameter.
 */
using System;
using Rhino.Geometry;
using Grasshopper.Kernel;
using Rhino.Geometry.Intersect;

namespace CurveComponents
{
  /// <summary>Finds Intersection points of curve and a line.</summary>
  public class Component_CurveLineIntersection_OBSOLETE : GH_Component
  {
    #region Component_CurveLineIntersection_OBSOLETE class

    public Component_CurveLineIntersection_OBSOLETE() : base("Curve | Line [OBSOLETE]", "CLX",
      "解算曲线和直线的交叉结果", "Intersect", "Mathematical") {}

    #endregion

    public override GH_Exposure Exposure => GH_Exposure.hidden;

    #region interface methods

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "要相交的曲线", GH_ParamAccess.item);
      pManager.AddLineParameter("直线", "L", "与之相交的直线", GH_ParamAccess.item);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddPointParameter("点", "P", "相交结果", GH_ParamAccess.item);
      pManager.AddNumberParameter("参数", "t", "曲线上的参数", GH_ParamAccess.item);
    }

    #endregion

    #region component interface

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Curve crv_first = null;
      Line ln = Line.Unset;

      if (!DA.GetData(0, ref crv_first))
        return;
      if (!DA.GetData(1, ref ln))
        return;

      // Invalid inputs end the solve with no message, unlike the error messages used for box and
      // extension failures.
      if (!crv_first.IsValid)
        return;
      if (!ln.IsValid)
        return;

      var boundingBox = crv_first.GetBoundingBox(true);
      if (!boundingBox.IsValid)
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "曲线边界方盒无法计算");
        return;
      }
      if (!ln.ExtendThroughBox(boundingBox))
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "射线无法被投射");
        return;
      }

      var tolerance = Grasshopper.Kernel.GH_Component.DocumentTolerance();

      var result = Intersection.CurveCurve(crv_first, new LineCurve(ln), tolerance, 2 * tolerance);
      // A null or empty result leaves both outputs unset.
      if (null == result)
        return;

      var intersections = result;

      if (intersections.Count == 0)
        return;
      for (int i = 0; i < intersections.Count; i++)
      {
        var ptA = intersections[i].PointA;
        var ptB = intersections[i].PointB;
        // The midpoint splits any gap the tolerance allows; e.g. PointA (0,0,0) and PointB
        // (0,0,0.004) give (0,0,0.002).
        var ptAB = 0.5 * (ptA + ptB);

        DA.SetData(0, ptAB);
        DA.SetData(1, intersections[i].ParameterA);

        // For an overlap, the end of the overlapping span is written next, paired with the
        // curve-side end parameter T1.
        if (intersections[i].IsOverlap)
        {
          ptA = intersections[i].PointA2;
          ptB = intersections[i].PointB2;
          ptAB = 0.5 * (ptA + ptB);

          DA.SetData(0, ptAB);
          DA.SetData(1, intersections[i].OverlapA.T1);
        }
      }
    }

    #endregion

    #region object model

    /// <summary>
    /// Provides an Icon for the component.
    /// </summary>
    protected override System.Drawing.Bitmap Icon => Properties.Resources.CurveLineIntersection_24x24;

    /// <summary>
    /// Represents the component.
    /// </summary>
    public override Guid ComponentGuid => new Guid("{DDAEA1A9-D6BD-4a18-AC11-8A4993954A03}");

    #endregion
  }
}//namespace CurveComponents
