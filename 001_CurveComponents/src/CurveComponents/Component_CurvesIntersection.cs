/*
 * Intersects every pair of curves in a list and outputs the hit points with the index and
 * parameter of both curves involved. All work happens in the main solve pass, and the pre-solve
 * pass returns at once. When tasks are enabled, one task per non-null pair is started first. A
 * second loop then walks the pairs in exactly the same order, so a running counter matches each
 * pair to its task.
 */
using System;
using System.Drawing;
using Rhino.Geometry;
using System.Collections.Generic;
using Grasshopper.Kernel;
using Rhino.Geometry.Intersect;
using System.Threading.Tasks;

namespace CurveComponents
{
  /// <summary>Intersects a list of curves with one another.</summary>
  public class Component_CurvesIntersection : GH_TaskCapableComponent<object>
  {
    #region Component_CurvesIntersection class

    public Component_CurvesIntersection() : base("多条曲线", "MCX",
      "解算多条曲线的交叉结果。", "Intersect", "Physical") { }

    #endregion


    #region interface methods

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "要相交的曲线", GH_ParamAccess.list);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddPointParameter("点", "P", "相交结果", GH_ParamAccess.list);
      pManager.AddIntegerParameter("索引A", "iA", "第一条交叉直线的索引", GH_ParamAccess.list);
      pManager.AddIntegerParameter("索引B", "iB", "第二条交叉直线的索引", GH_ParamAccess.list);
      pManager.AddNumberParameter("参数A", "tA", "第一条曲线上的参数", GH_ParamAccess.list);
      pManager.AddNumberParameter("参数B", "tB", "第二条曲线上的参数", GH_ParamAccess.list);
    }

    #endregion


    #region component interface

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      if (InPreSolve)
        return;

      var curves = new List<Curve>();
      if (!DA.GetDataList(0, curves))
        return;

      var intersectionPts = new List<Point3d>();
      var curveAIndex = new List<int>();
      var curveBIndex = new List<int>();
      var curveAParams = new List<double>();
      var curveBParams = new List<double>();

      List<Task<CurveIntersections>> tasks = null;
      if (UseTasks)
      {
        // Capacity n*n is an upper bound; only pairs with i < j are queued, e.g. 3 curves give the
        // pairs (0,1), (0,2) and (1,2).
        tasks = new List<Task<CurveIntersections>>(curves.Count * curves.Count);
        var doc_tol = Grasshopper.Kernel.GH_Component.DocumentTolerance();
        for (int i = 0; i < curves.Count - 1; i++)
        {
          if (null != curves[i])
          for (int j = i + 1; j < curves.Count; j++)
          {
            if(null != curves[j])
            {
              // Local copies make each task capture the curves of its own pair rather than the
              // loop variables, which change before the task runs.
              var ic = curves[i];
              var jc = curves[j];
              tasks.Add(Task.Run(() => Intersection.CurveCurve(ic, jc, doc_tol, 5 * doc_tol)));
            }
          }
        }
      } 
      var k = 0;
      // A single curve or an empty list leaves this loop unrun, so all outputs are empty lists.
      for (int i = 0; i < curves.Count - 1; i++)
      {
        if (null != curves[i])
        for (int j = i + 1; j < curves.Count; j++)
        {
          if (null != curves[j])
          {
            CurveIntersections x = null;
            if (null != tasks)
            {
              // k must advance in step with the queueing loop, so any change to the null checks or
              // loop bounds in one loop has to be mirrored in the other.
              x = tasks[k++].Result;
            } else
            {
              x = Intersection.CurveCurve(curves[i], curves[j], Grasshopper.Kernel.GH_Component.DocumentTolerance(),
              5 * Grasshopper.Kernel.GH_Component.DocumentTolerance());
            }
            if (null != x && x.Count > 0)
            {
              var pts = new List<Point3d>(x.Count);
              var tis = new List<double>(x.Count);
              var tjs = new List<double>(x.Count);
              for (int c = 0; c < x.Count; c++)
              {
                var aOverlap = x[c].OverlapA;
                var bOverlap = x[c].OverlapB;
                // Each result point is the midpoint of the two curves' points, and its parameters
                // come from the start of each overlap interval.
                pts.Add(0.5 * (x[c].PointA + x[c].PointB));
                tis.Add(aOverlap.T0);
                tjs.Add(bOverlap.T0);
                // An overlap adds a second result for the end of the span, so it counts twice in
                // all five outputs.
                if (x[c].IsOverlap)
                {
                  pts.Add(0.5 * (x[c].PointA2 + x[c].PointB2));
                  tis.Add(aOverlap.T1);
                  tjs.Add(bOverlap.T1);
                }
              }
              // Every result of the pair is tagged with i and j, keeping all five output lists the
              // same length.
              for (int c = 0; c < pts.Count; c++)
              {
                intersectionPts.Add(pts[c]);
                curveAIndex.Add(i);
                curveBIndex.Add(j);
                curveAParams.Add(tis[c]);
                curveBParams.Add(tjs[c]);
              }
            }
          }
        }
      }
      DA.SetDataList(0, intersectionPts);
      DA.SetDataList(1, curveAIndex);
      DA.SetDataList(2, curveBIndex);
      DA.SetDataList(3, curveAParams);
      DA.SetDataList(4, curveBParams);
    }
    #endregion

    #region object model

    /// <summary>
    /// Provides an Icon for the component.
    /// </summary>
    protected override System.Drawing.Bitmap Icon => Properties.Resources.CurveCurveIntersection2_24x24;

    /// <summary>
    /// Represents the component.
    /// </summary>
    public override Guid ComponentGuid => new Guid("{931E6030-CCB3-4a7b-A89A-99DCCE8770CD}");

    public override GH_Exposure Exposure => GH_Exposure.primary | GH_Exposure.obscure;
        #endregion
    }
}
