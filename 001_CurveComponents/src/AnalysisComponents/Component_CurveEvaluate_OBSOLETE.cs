/*
 * Two hidden components marked Obsolete that evaluate a curve at a single parameter t. Both read a
 * curve and a number and reject a non-finite t. Both add a remark when t lies outside the domain
 * by more than 1e-10, yet still evaluate the point and tangent there. The second also outputs the
 * arc length from the domain start to t. Only the first stops on an invalid curve.
 */
using System;
using System.Linq;
using System.Drawing;

using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Geometry;
using Grasshopper.Kernel.Types;

using Rhino;
using Rhino.Geometry;

namespace AnalysisComponents
{
  [Obsolete]
  public class Component_EvaluateCurve_OBSOLETE : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the Component_EvaluateCurve class.
    /// </summary>
    public Component_EvaluateCurve_OBSOLETE()
      : base("求值曲线", "Eval", "求指定参数处曲线的值。", "曲线", "Analysis")
    { }

    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.hidden; }
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "基准曲线", GH_ParamAccess.item);
      pManager.AddNumberParameter("参数", "t", "要求值的曲线参数", GH_ParamAccess.item);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddPointParameter("点", "P", "在曲线上{t}处的点", GH_ParamAccess.item);
      pManager.AddVectorParameter("切向", "T", "{t}处的切向量", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Curve crv = null;
      double t = Double.NaN;

      if (!DA.GetData(0, ref crv)) return;
      if (!crv.IsValid) return;
      if (!DA.GetData(1, ref t)) return;
      // IsValidDouble rejects NaN and Rhino's unset value, so the NaN default of t never reaches
      // evaluation.
      if (!RhinoMath.IsValidDouble(t)) return;

      // The 1e-10 margin absorbs rounding at the domain ends. For domain [0,1], t = 1.00000000001
      // passes quietly while t = 1.001 triggers the remark, and evaluation proceeds in both cases.
      if ((t < crv.Domain.Min - 1e-10) || (t > crv.Domain.Max + 1e-10))
        AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "Parameter is outside the curve domain, results may be unpredictable");

      DA.SetData(0, crv.PointAt(t));
      DA.SetData(1, crv.TangentAt(t));
    }

    public override Guid ComponentGuid
    {
        get { return new Guid("{164D0429-E5F5-4292-AA80-3F88D43CDAC2}"); }
    }

    protected override System.Drawing.Bitmap Icon
    {
        get { return CurveComponents.Properties.Resources.CurveEvaluate_24x24; }
    }
  }

  /// <summary>
  /// Adds a length output to the point and tangent outputs of the class above, and performs no
  /// validity check on the input curve.
  /// </summary>
  [Obsolete]
  public class Component_EvaluateCurve_OBSOLETE_AS_WELL : GH_Component
    {
    /// <summary>
    /// Initializes a new instance of the Component_EvaluateCurve class.
    /// </summary>
    public Component_EvaluateCurve_OBSOLETE_AS_WELL()
      : base("求值曲线", "Eval", "求指定参数处曲线的值。", "曲线", "Analysis")
    { }
    
    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "要求值的曲线", GH_ParamAccess.item);
      pManager.AddNumberParameter("参数", "t", "曲线区间内要求值的参数", GH_ParamAccess.item);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddPointParameter("点", "P", "在曲线上{t}处的点", GH_ParamAccess.item);
      pManager.AddVectorParameter("切向", "T", "{t}处的切向量", GH_ParamAccess.item);
      pManager.AddNumberParameter("长度", "L", "Length along the curve from the start to {t}", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Curve crv = null;
      if (!DA.GetData(0, ref crv)) return;

      double t = Double.NaN;
      if (!DA.GetData(1, ref t)) return;
      if (!RhinoMath.IsValidDouble(t)) return;

      if ((t < crv.Domain.Min - 1e-10) || (t > crv.Domain.Max + 1e-10))
        AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "参数在曲线区间之外，结果可能是不可预知的。");

      // Length is measured over the sub-interval from the domain start to t; for a line of length
      // 10 with domain [0,10], t = 4 gives 4.
      double length = crv.GetLength(new Interval(crv.Domain.Min, t));

      DA.SetData(0, crv.PointAt(t));
      DA.SetData(1, crv.TangentAt(t));
      DA.SetData(2, length);
    }
    
    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.hidden; }
    }

    public override Guid ComponentGuid
    {
        get { return new Guid("{FDF09135-FAE5-4e5f-B427-B1F384CA3009}"); }
    }

    protected override System.Drawing.Bitmap Icon
    {
        get { return CurveComponents.Properties.Resources.CurveEvaluate_24x24; }
    }
  }
}
