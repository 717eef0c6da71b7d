/*
 * Hidden variant of the curve–line intersection in which the first-only choice is a boolean input
 * F, defaulting to false, rather than a menu setting. The line is extended through the curve's
 * bounding box and intersected with the curve. The events are flattened into point and parameter
 * lists plus a count. The outputs are registered as lists, so single mode wraps its one result in
 * a one-element array.
 */
using System;
using System.Collections.Generic;
using Grasshopper.Kernel;
using Rhino.Geometry;
using Rhino.Geometry.Intersect;

namespace CurveComponents
{
  /// <summary>Finds Intersection points of curve and a line.</summary>
  public class Component_CurveLineIntersection_OBSOLETEASWELL : GH_Component
  {
    #region Component_CurveLineIntersection_OBSOLETEASWELL class

    public Component_CurveLineIntersection_OBSOLETEASWELL()
      : base("曲线|直线", "CLX", "解算曲线和直线的交叉结果", "Intersect", "Mathematical")
    { }

    #endregion

    #region interface methods

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "要相交的曲线", GH_ParamAccess.item);
      pManager.AddLineParameter("直线", "L", "与之相交的直线", GH_ParamAccess.item);
      pManager.AddBooleanParameter("第一", "F", "Limit to first intersection only",  GH_ParamAccess.item, false);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddPointParameter("点", "P", "相交结果", GH_ParamAccess.list);
      pManager.AddNumberParameter("参数", "t", "曲线上的参数", GH_ParamAccess.list);
      pManager.AddIntegerParameter("总数", "N", "交叉结果数", GH_ParamAccess.item);
    }

    #endregion

    #region component interface

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Curve crv_first = null;
      Line ln = Line.Unset;
      bool first = false;

      if (!DA.GetData(0, ref crv_first))
        return;
      if (!DA.GetData(1, ref ln))
        return;
      // Since F has a default of false, this only stops the solve when no value can be read for
      // it.
      if (!DA.GetData(2, ref first))
        return;

      if (!ln.IsValid)
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无效射线");
        return;
      }

      var boundingBox = crv_first.GetBoundingBox(false);
      if (!boundingBox.IsValid)
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "曲线边界方盒无法计算");
        return;
      }
      // The added length of 1.0 makes the segment reach past the box, so the finite line acts as
      // unbounded within the curve's extent.
      if (!ln.ExtendThroughBox(boundingBox, 1.0))
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "射线无法被投射");
        return;
      }

      var tolerance = Grasshopper.Kernel.GH_Component.DocumentTolerance();

      var intersections = Intersection.CurveCurve(crv_first, new LineCurve(ln), tolerance, 2 * tolerance);

      if (first)//Only 1 result...
      {
        // With no events the count is 0 and both list outputs are given null.
        if (intersections.Count == 0)
        {
          DA.SetDataList(0, null);
          DA.SetDataList(1, null);
          DA.SetData(2, 0);
          return;
        }
        // Wrapping in an array keeps the list-access outputs fed with exactly one item.
        DA.SetDataList(0, new[] { intersections[0].PointA });
        DA.SetDataList(1, new[] { intersections[0].ParameterA });
        DA.SetData(2, 1);
      }
      else
      {
        var ptA = new List<Point3d>(intersections.Count);
        var parA = new List<double>(intersections.Count);
        var count = 0;
        // No seam check is made here, so every event passes through; an overlap contributes both
        // its start point and its end point, e.g. two overlaps give N = 4.
        for (int i = 0; i < intersections.Count; i++)
        {
          ptA.Add(intersections[i].PointA);
          parA.Add(intersections[i].ParameterA);
          count++;
          if (intersections[i].IsOverlap)
          {
            ptA.Add(intersections[i].PointA2);
            parA.Add(intersections[i].OverlapA.T1);
            count++;
          }
        }
        DA.SetDataList(0, ptA);
        DA.SetDataList(1, parA);
        DA.SetData(2, count);
      }
    }//SolveInstance

    #endregion

    #region object model

    /// <summary>
    /// Overrides the expousure property to bury it.
    /// </summary>
    public override GH_Exposure Exposure => GH_Exposure.hidden;

    /// <summary>
    /// Represents the component.
    /// </summary>
    public override Guid ComponentGuid => new Guid("{9396BE03-8159-43bf-B3E7-2C86C8D04FC0}");

    /// <summary>
    /// Provides an Icon for the component.
    /// </summary>
    protected override System.Drawing.Bitmap Icon => Properties.Resources.CurveLineIntersection_24x24;
    #endregion
  }
}//namespace CurveComponents
