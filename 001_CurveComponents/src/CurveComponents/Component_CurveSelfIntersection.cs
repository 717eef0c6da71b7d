/*
 * Finds every self-intersection event of a curve and outputs the points and curve parameters
 * sorted by parameter. The work runs in the two passes of the task-capable base. During pre-solve
 * each iteration's curve starts a background task running Compute. In the main pass the results
 * are collected, or Compute is run directly when no stored result is available. SolveResults
 * carries the two parallel arrays from Compute to the outputs.
 */
using System;
using Rhino.Geometry;
using System.Collections.Generic;
using Grasshopper.Kernel;
using Rhino.Geometry.Intersect;
using Grasshopper.Kernel.Types;
using System.Threading.Tasks;

namespace CurveComponents
{
  /// <summary>Finds ALL self intersection events of the curve (not just the first!!!).</summary>
  public class Component_CurveSelfIntersection : GH_TaskCapableComponent<Component_CurveSelfIntersection.SolveResults>
  {
    #region Component_CurveSelfIntersection class

    public Component_CurveSelfIntersection()
       : base("曲线|自身", "CX", "解算曲线的全部自相交结果", "Intersect", "Physical") {}

    #endregion

    #region interface methods

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "自相交的曲线", GH_ParamAccess.item);
    }
    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddPointParameter("点", "P", "相交结果", GH_ParamAccess.list);
      pManager.AddNumberParameter("参数", "t", "曲线上的参数", GH_ParamAccess.list);
    }

    #endregion

    #region component interface

    /// <summary>
    /// Holds points P and parameters T as arrays of equal length; entry k of one belongs to entry k
    /// of the other.
    /// </summary>
    public class SolveResults
    {
      public Point3d[] P { get; set; }
      public double[] T { get; set; }
    }

    private SolveResults Compute(Curve crv)
    {
      var pts = new List<Point3d>();
      var t = new List<double>();
      var intersections = Intersection.CurveSelf(crv, Grasshopper.Kernel.GH_Component.DocumentTolerance());
      if (null != intersections && intersections.Count > 0)
        for (int i = 0; i < intersections.Count; i++)
        {
          // A point event yields two entries, one for each parameter at which the curve passes the
          // crossing; e.g. a loop meeting itself at t=0.2 and t=0.8 gives two points and both
          // parameters.
          if (intersections[i].IsPoint)
          {
            pts.Add(intersections[i].PointA);
            pts.Add(intersections[i].PointB);
            t.Add(intersections[i].ParameterA);
            t.Add(intersections[i].ParameterB);
          }
          else
          {
            // An overlap yields four entries: the start and end of the span on each side, with
            // parameters taken from the two overlap intervals.
            pts.Add(intersections[i].PointA);
            pts.Add(intersections[i].PointA2);
            pts.Add(intersections[i].PointB);
            pts.Add(intersections[i].PointB2);
            t.Add(intersections[i].OverlapA.T0);
            t.Add(intersections[i].OverlapA.T1);
            t.Add(intersections[i].OverlapB.T0);
            t.Add(intersections[i].OverlapB.T1);
          }
        }//here we need to sort the intersections by parameters, since
      //some of them are overlaps,
      //while others are points and thus can be added to pts/t array
      //in wrong order...
      var ptResults = pts.ToArray();
      var tResults = t.ToArray();
      // Sorting the parameters as keys moves each point along with its parameter; e.g. T [0.8,
      // 0.2] with P [a, b] becomes T [0.2, 0.8] with P [b, a].
      Array.Sort(tResults, ptResults);

      return new SolveResults()
      {
        P = ptResults,
        T = tResults
      };
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {

      if (InPreSolve)
      {
        Curve crv = null;
        Task<SolveResults> task = null;
        if (DA.GetData(0, ref crv))
        {
          task = Task.Run(() => Compute(crv), CancelToken);
        }
        // The task is added even when it is null, so the list keeps one entry per iteration.
        TaskList.Add(task);
        return;
      }

      SolveResults results;
      // When no stored result exists for this iteration, the curve is read again and solved on the
      // spot.
      if (!GetSolveResults(DA, out results))
      {
        Curve crv = null;
        if (!DA.GetData(0, ref crv)) { return; }
        results = Compute(crv);
      }

      if (null != results)
      {
      DA.SetDataList(0, results.P);
      DA.SetDataList(1, results.T);}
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
    protected override System.Drawing.Bitmap Icon => Properties.Resources.CurveSelfIntersection_24x24;

    /// <summary>
    /// Represents the component.
    /// </summary>
    public override Guid ComponentGuid => new Guid("{0991AC99-6A0B-47a9-B07D-DD510CA57F0F}");

    #endregion
  }
}
