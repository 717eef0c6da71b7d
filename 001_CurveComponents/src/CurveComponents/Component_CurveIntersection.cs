using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

using Rhino.Geometry.Intersect;
using Rhino.Geometry;
using Grasshopper.Kernel;

namespace CurveComponents
{
  /// <summary>
  /// Curve/curve intersection that can run on tasks. Each hit gives a midpoint and parameters on
  /// both curves, and an overlap adds a second entry for its far end.
  /// </summary>
  public class Component_CurveIntersection : GH_TaskCapableComponent<Component_CurveIntersection.SolveResults>
  {
    /// <summary>
    /// Initializes a new instance of the Component_CurveIntersection class.
    /// </summary>
    public Component_CurveIntersection()
      : base("曲线|曲线", "CCX",
          "解算两条曲线的交叉结果。",
          "Intersect", "Physical")
    {
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线A", "A", "第一条曲线", GH_ParamAccess.item);
      pManager.AddCurveParameter("曲线B", "B", "第二条曲线", GH_ParamAccess.item);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddPointParameter("点", "P", "相交结果", GH_ParamAccess.list);
      pManager.AddNumberParameter("参数A", "tA", "第一条曲线上的参数", GH_ParamAccess.list);
      pManager.AddNumberParameter("参数B", "tB", "第二条曲线上的参数", GH_ParamAccess.list);
    }
    private SolveResults Compute(Curve crvA, Curve crvB)
    {
      // Basis
      CurveIntersections x = Intersection.CurveCurve(crvA, crvB, DocumentTolerance(), 5.0 * DocumentTolerance());
      List<Point3d> M = new List<Point3d>(x.Count);
      List<double> A = new List<double>(x.Count);
      List<double> B = new List<double>(x.Count);
      for (int i = 0; i < x.Count; i++)
      {
        Interval oA = x[i].OverlapA;
        Interval oB = x[i].OverlapB;

        // The output point is the midpoint of the two curve hits, not either curve's own point.
        M.Add(0.5 * (x[i].PointA + x[i].PointB));
        A.Add(oA.T0);
        B.Add(oB.T0);

        // Alter output for overlap cases
        if (x[i].IsOverlap)
        {
          M.Add(0.5 * (x[i].PointA2 + x[i].PointB2));
          A.Add(oA.T1);
          B.Add(oB.T1);
        }
      }
      return new SolveResults() { M = M, A = A, B = B };
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      if (InPreSolve)
      {
        // First pass, collect the input parameters and add to our task queue
        Curve crvA = null;
        Curve crvB = null;

        if (!DA.GetData(0, ref crvA)) { TaskList.Add(null); return; }
        if (!DA.GetData(1, ref crvB)) { TaskList.Add(null); return; }

        Task<SolveResults> task = null;
        if (DA.GetData(0, ref crvA))
        {
          if (DA.GetData(1, ref crvB))
            task = Task.Run(() => Compute(crvA, crvB), CancelToken);
        }

        // A null task is still added, keeping the task list aligned with iteration order.
        TaskList.Add(task);
        return;
      }

      SolveResults id;
      // When no precomputed result exists, such as when tasks are not used, it is computed
      // synchronously here.
      if (!GetSolveResults(DA, out id))
      {
        // No SolveResults result was provided, we need to calculate outputs manually

        // Input
        Curve crvA = null;
        Curve crvB = null;

        if (!DA.GetData(0, ref crvA)) return;
        if (!DA.GetData(1, ref crvB)) return;

        id = Compute(crvA, crvB);
      }
      if (id != null)
      {
        // Output
        DA.SetDataList(0, id.M);
        DA.SetDataList(1, id.A);
        DA.SetDataList(2, id.B);
      }
    }

    public class SolveResults
    {
      public List<Point3d> M
      {
        get;
        set;
      }
      public List<double> A
      {
        get;
        set;
      }
      public List<double> B
      {
        get;
        set;
      }
    }

    /// <summary>
    /// Gets the unique ID for this component. Do not change this ID after release.
    /// </summary>
    public override Guid ComponentGuid
    {
      get { return new Guid("{84627490-0FB2-4498-8138-AD134EE4CB36}"); }
    }

    /// <summary>
    /// Provides an Icon for every component that will be visible in the User Interface.
    /// Icons need to be 24x24 pixels.
    /// </summary>
    protected override System.Drawing.Bitmap Icon
    {
      get { return Properties.Resources.CurveCurveIntersection_24x24; }
    }

    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.primary; }
    }
  }
}
