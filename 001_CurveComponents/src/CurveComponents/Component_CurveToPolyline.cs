using System;
using System.Collections.Generic;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;
using Rhino;
using Rhino.Geometry;

namespace CurveComponents
{
  public class Component_CurveToPolyline : GH_Component
  {
    private bool m_degrees;
    /// <summary>
    /// Initializes a new instance of the Component_CurveToPolyline class.
    /// </summary>
    public Component_CurveToPolyline()
      : base("曲线至多重直线", "ToPoly",
          "将曲线转换到多重直线",
          "曲线", "Util")
    {
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "要简化的曲线", GH_ParamAccess.item);
      pManager.AddNumberParameter("公差(偏差)", "Td", "偏差公差", GH_ParamAccess.item, 0.0);
      pManager.AddAngleParameter("公差(角度)", "Ta", "角度公差(弧度)", GH_ParamAccess.item, 0.0);

      pManager.AddNumberParameter("最小边", "E-", "(可选)允许的最小分段长度", GH_ParamAccess.item);
      pManager.AddNumberParameter("最大边", "E+", "(可选)允许的最大分段长度", GH_ParamAccess.item);
      pManager[3].Optional = true;
      pManager[4].Optional = true;
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddCurveParameter("多重直线", "P", "已转换的曲线", GH_ParamAccess.item);
      pManager.AddIntegerParameter("分段", "S", "多重直线段数", GH_ParamAccess.item);
    }

    /// <summary>
    /// The angle parameter's degree toggle is read once before solving, so every iteration converts
    /// in the same way.
    /// </summary>
    protected override void BeforeSolveInstance()
    {
      m_degrees = false;
      Param_Number p = base.Params.Input[2] as Param_Number;
      if (p != null) m_degrees = p.UseDegrees;
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      // Input
      Curve crv = null;
      double tol = 0.0, atol = 0.0, min = 0.0, max = 0.0;

      if (!DA.GetData(0, ref crv)) return;
      if (!DA.GetData(1, ref tol)) return;
      if (!DA.GetData(2, ref atol)) return;
      DA.GetData(3, ref min);
      // Max defaults to zero (unbounded) when E+ is not set, and only a set max is checked against min
      // below.
      max = 0.0;
      bool hasMax = DA.GetData(4, ref max);

      if (m_degrees)
      {
        atol = RhinoMath.ToRadians(atol);
      }

      // Negative values are clamped to zero.
      if (tol <= 0.0) tol = 0.0;
      if (atol <= 0.0) atol = 0.0;
      if (min <= 0.0) min = 0.0;
      if (max <= 0.0) max = 0.0;

      // This is checked after clamping, so a negative max with a positive min becomes 0 and fails
      // here.
      if (hasMax && max < min)
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "最大边长必须大于最小边长。");
        return;
      }
      // Span counts and the first length pair are zero; only tol, atol, min and max reach
      // ToPolyline.
      int nMinSpans = 0;
      int nMaxSpans = 0;
      double dMinimumLength = 0.0;
      double dMaximumLength = 0.0;
      PolylineCurve poly = crv.ToPolyline(nMinSpans, nMaxSpans, atol, dMinimumLength,
        dMaximumLength, tol, min, max, true);
      if (poly == null)
      {
        // A failed conversion outputs null and zero segments instead of leaving the outputs unset.
        DA.SetData(0, null);
        DA.SetData(1, 0);
        return;
      }

      DA.SetData(0, poly);
      DA.SetData(1, poly.SpanCount);
    }
    public override IEnumerable<string> Keywords
    {
      get
      {
        return new string[] { "转换" };
      }
    }

    /// <summary>
    /// Provides an Icon for every component that will be visible in the User Interface.
    /// Icons need to be 24x24 pixels.
    /// </summary>
    protected override System.Drawing.Bitmap Icon
    {
      get { return Properties.Resources.CurveToPolyline_24x24; }
    }

    /// <summary>
    /// Gets the unique ID for this component. Do not change this ID after release.
    /// </summary>
    public override Guid ComponentGuid
    {
      get { return new Guid("{2956D989-3599-476F-BC92-1D847AFF98B6}"); }
    }

    /// <summary>
    /// Gets the exposure for this component.
    /// </summary>
    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.tertiary | GH_Exposure.hidden; }
    }
  }
}
