/*
 * Rebuilds a curve with a set number of control points, optionally keeping the end tangents. It
 * uses the degree input when one is given and the input curve's own degree otherwise. Counts over
 * 1000 are clamped with a remark before Curve.Rebuild runs.
 */
using System;

using Grasshopper.Kernel;
using Rhino.Geometry;

namespace CurveComponents
{
  public class Component_RebuildCurve : GH_Component
  {
    public Component_RebuildCurve()
      : base("重建曲线", "ReB", "用特定数值的控制点重建曲线。", "曲线", "Util")
    { }

    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.tertiary | GH_Exposure.obscure; }
    }

    public override Guid ComponentGuid
    {
      get { return new Guid("{9333C5B3-11F9-423c-BBB5-7E5156430219}"); }
    }

    protected override System.Drawing.Bitmap Icon
    {
      get { return Properties.Resources.RebuildCurve_24x24; }
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "要重建的曲线", GH_ParamAccess.item);
      pManager.AddIntegerParameter("阶数", "D", "(可选)曲线的阶数(若被忽略，则使用输入曲线的阶数)", GH_ParamAccess.item);
      pManager.AddIntegerParameter("总数", "N", "控制点数", GH_ParamAccess.item, 10);
      pManager.AddBooleanParameter("切向", "T", "保持曲线末端切线", GH_ParamAccess.item, false);

      pManager[1].Optional = true;
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "已重建的曲线", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Curve curve = null;
      if (!DA.GetData(0, ref curve))
        return;

      // The degree starts as the curve's own degree; because that input is optional, GetData
      // leaves this value in place when nothing is supplied.
      int degree = curve.Degree;
      DA.GetData(1, ref degree);

      int count = 0;
      if (!DA.GetData(2, ref count))
        return;

      // Only the upper bound is enforced here; lower counts are passed to Rebuild as given.
      if (count > 1000)
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "重建数被限制为1000个点。");
        count = 1000;
      }

      bool tangents = false;
      if (!DA.GetData(3, ref tangents))
        return;

      // Rebuild returns a new curve, or null on failure, and that result goes to the output either
      // way.
      var curve1 = curve.Rebuild(count, degree, tangents);
      DA.SetData(0, curve1);
    }
  }
}
