using System;
using System.Linq;

using Rhino;
using Rhino.Geometry;

using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Geometry;
using Grasshopper.Kernel.Types;

namespace AnalysisComponents
{
  /// <summary>
  /// Outputs the control polygon both as one polyline and as its list of points.
  /// </summary>
  public class Component_ControlPolygon : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the Component_ControlPolygon class.
    /// </summary>
    public Component_ControlPolygon()
      : base("控制多边形", "CPoly", "提取曲线的nurbs控制多边形", "曲线", "Analysis")
    {
    }

    /// <summary>
    /// Registers all the input parameters for this component.
    /// </summary>
    protected override void RegisterInputParams(Grasshopper.Kernel.GH_Component.GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "要求值的曲线", GH_ParamAccess.item);
    }

    /// <summary>
    /// Registers all the output parameters for this component.
    /// </summary>
    protected override void RegisterOutputParams(Grasshopper.Kernel.GH_Component.GH_OutputParamManager pManager)
    {
      pManager.AddCurveParameter("多边形", "C", "控制输入曲线调整周期性的多边形曲线", GH_ParamAccess.item);
      pManager.AddPointParameter("点", "P", "控制多边形点", GH_ParamAccess.list);
    }

    /// <summary>
    /// This is the method that actually does the work.
    /// </summary>
    /// <param name="DA">The DA object can be used to retrieve data from input parameters and 
    /// to store data in output parameters.</param>
    protected override void SolveInstance(Grasshopper.Kernel.IGH_DataAccess DA)
    {
      Curve crv = null;
      if (!DA.GetData(0, ref crv)) return;

      Polyline poly = null;

      NurbsCurve nurb = crv.ToNurbsCurve();
      if (nurb == null)
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "曲线不能被转换为Nurbs曲线");
      else
      {
        // For a periodic curve, the control points come from the NURBS form, so the polygon
        // follows that form's point list.
        poly = nurb.Points.ControlPolygon();
        if (poly == null) AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "控制多边形无法被创建");
      }

      // When conversion fails, poly is still null here and both outputs receive null.
      DA.SetData(0, poly);
      DA.SetDataList(1, poly);
    }

    public override Guid ComponentGuid
    {
      get { return new Guid("{66D2A68E-2F1D-43d2-A53B-C6A4D17E627B}"); }
    }

    public override GH_Exposure Exposure
    {
        get { return GH_Exposure.secondary; }
    }

    protected override System.Drawing.Bitmap Icon
    {
      get { return CurveComponents.Properties.Resources.CurveControlPolygon_24x24; }
    }
  }
}
