using Grasshopper.Kernel;
using Rhino.Geometry;
using System;

namespace AnalysisComponents
{


  /// <summary>
  /// Calculate closest points between two curves
  /// </summary>
  public class Component_CurveProximity : GH_Component
  {
    /// <summary>
    /// Component is a proximity calculator
    /// </summary>
    public Component_CurveProximity()
      : base("曲线最接近", "CrvProx", "查找两条曲线之间的最相近点。", "曲线", "Analysis")
    { }
    #region Component I/O
    /// <summary>
    /// Component input parameters
    /// </summary>
    /// <param name="pManager"></param>
    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线A", "A", "第一条曲线", GH_ParamAccess.item);
      pManager.AddCurveParameter("曲线B", "B", "第二条曲线", GH_ParamAccess.item);


    }
    /// <summary>
    /// Component output parameters
    /// </summary>
    /// <param name="pManager"></param>
    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddPointParameter("点A", "A", "曲线A上最相近曲线B的点", GH_ParamAccess.item);
      pManager.AddPointParameter("点B", "B", "曲线B上最相近曲线A的点", GH_ParamAccess.item);
      pManager.AddNumberParameter("距离", "D", "两条曲线之间的最小距离", GH_ParamAccess.item);

    }
    #endregion


    /// <summary>
    /// Actual solver
    /// </summary>
    /// <param name="DA"></param>
    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Curve crvA = null;
      Curve crvB = null;

      if (!DA.GetData(0, ref crvA))
        return;

      if (!DA.GetData(1, ref crvB))
        return;


      Point3d p0;
      Point3d p1;


      // p0 lies on A and p1 on B. Outputs keep that order.
      bool rc = crvA.ClosestPoints(crvB, out p0, out p1);

      if (!rc)
      {
        // If the search fails, no outputs are set.
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "曲线最相近点操作失败");
        return;
      }

      DA.SetData(0, p0);
      DA.SetData(1, p1);
      // D is derived from the two returned points, not reported separately, so it is 0 where the
      // curves touch or cross.
      DA.SetData(2, p1.DistanceTo(p0));
    }
    /// <summary>
    /// Code hiding
    /// </summary>
    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.secondary | GH_Exposure.obscure; }
    }

    /// <summary>
    /// Creates unique GUID that identifies this component in the map
    /// </summary>
    public override Guid ComponentGuid
    {
      get { return new Guid("{6B7BA278-5C9D-42F1-A61D-6209CBD44907}"); }
    }


    /// <summary>
    /// Component icon definition
    /// </summary>
    protected override System.Drawing.Bitmap Icon
    {
      get
      {
        return CurveComponents.Properties.Resources.CurveCC_24x24;
      }
    }
  }
}
