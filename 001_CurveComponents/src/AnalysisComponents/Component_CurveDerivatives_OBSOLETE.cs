using Grasshopper.Kernel;
using Rhino.Geometry;
using System;
using Grasshopper.Kernel.Types;

namespace AnalysisComponents
{
  /// <summary>
  /// CurveDerivatives Class. NOTE: This component was replaced with new one that is more flexible.
  /// Please use Analysis->Derivatives moving forward.
  /// </summary>
  public class Component_CurveDerivatives_OBSOLETE : GH_Component
  {
    #region Component registration override
    /// <summary>
    /// Component is derivatives calculator
    /// </summary>
    public Component_CurveDerivatives_OBSOLETE()
      : base("导数", "CDiv", "在指定参数处求曲线的导数。", "曲线", "Analysis")
    {

    }
    /// <summary>
    /// Component input parameters registration
    /// </summary>
    /// <param name="pManager"></param>
    protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "要求值的曲线", GH_ParamAccess.item);
      pManager.AddNumberParameter("参数", "t", "曲线区间内要求值的参数", GH_ParamAccess.item);
      // Defaults to 3 derivatives.
      pManager.AddIntegerParameter("总数", "N", "Number of derivatives to solve", GH_ParamAccess.item, 3);
    }
    /// <summary>
    /// Component output parameters
    /// </summary>
    /// <param name="pManager"></param>
    protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
    {
      pManager.AddPointParameter("点", "P", "曲线上{t}处的点", GH_ParamAccess.item);
      pManager.AddVectorParameter("导数", "d", "Curve derivative vectors at {t}", GH_ParamAccess.list);
    }
    #endregion
    /// <summary>
    /// Actual solver
    /// </summary>
    /// <param name="DA"></param>
    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Curve crv = null;
      if (!DA.GetData(0, ref crv))
        return;

      double dblParameter = double.NaN;
      if (!DA.GetData(1, ref dblParameter))
        return;
      if (!Rhino.RhinoMath.IsValidDouble(dblParameter))
        return;

      int derivativeCount = 0;
      if (!DA.GetData(2, ref derivativeCount))
        return;

      Vector3d[] derivatives = null;
      // A zero or negative count still outputs the point. The vector list is then null.
      if (derivativeCount <= 0)
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "You must supply a positive derivative count");
      }
      else
      {
        // The array holds the point at index 0 followed by derivativeCount derivatives, and all of
        // it goes to d.
        derivatives = crv.DerivativeAt(dblParameter, derivativeCount);
        if (derivatives == null)
        {
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "曲线于此处无法被求值:" + dblParameter);
        }
      }
      //Execute algorithm    
      Point3d point_onCurve = crv.PointAt(dblParameter);

      //Assing data to parameters
      DA.SetData(0, point_onCurve);
      DA.SetDataList(1, derivatives);
    }

    /// <summary>
    /// Code hiding
    /// </summary>
    public override GH_Exposure Exposure
    {
      // Hidden keeps old definitions loading, by GUID, without offering this in the toolbar.
      get { return GH_Exposure.hidden; }
    }

    /// <summary>
    /// GUID that uniquelly identifies thi component in component map
    /// </summary>
    public override Guid ComponentGuid
    {
      get { return new Guid("{C2E16CA3-9508-4fa4-AEB3-0B1F0EBB72E3}"); }
    }


    /// <summary>
    /// Component Icon definition
    /// </summary>
    protected override System.Drawing.Bitmap Icon
    {
      get
      {
        return CurveComponents.Properties.Resources.CurveDerivatives_24x24;
      }
    }
  }
}
