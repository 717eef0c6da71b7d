/*
 * Splits a curve's length at a parameter. L- is the length from the domain start to the parameter
 * and L+ the length from the parameter to the domain end. Each side is measured and validated on
 * its own.
 */
using System;
using Grasshopper.Kernel;
using Rhino;
using Rhino.Geometry;
using Rhino.Runtime;
using CurveComponents.Properties;

namespace AnalysisComponents
{
  /// <summary>
  /// <para>This tool computes the length of a curve at a parameter on either side.</para>
  /// </summary>
  public class Component_LengthParameter : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the Component_LengthParameter class.
    /// </summary>
    public Component_LengthParameter() : base("长度(参数)", "LenP", "测量一个曲线内参数的两侧长度", "曲线", "Analysis") { }

    protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "要测量的曲线", GH_ParamAccess.item);
      pManager.AddNumberParameter("参数", "P", "曲线内的参数", GH_ParamAccess.item);
    }

    protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
    {
      pManager.AddNumberParameter("长度", "L-", "从起始端到参数的曲线长度", GH_ParamAccess.item);
      pManager.AddNumberParameter("长度", "L+", "从参数到末尾端的曲线长度", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Curve c = null;
      double t = 0.0;
      if (!DA.GetData(0, ref c))
        return;
      if (!DA.GetData(1, ref t))
        return;

      // Both pieces share t as their common boundary, so for t inside the domain L- and L+ add up
      // to the whole curve length, within the accuracy of GetLength.
      Interval t0 = new Interval(c.Domain.Min, t);
      Interval t1 = new Interval(t, c.Domain.Max);
      // When t lies outside the domain, one interval comes out decreasing, and flipping it keeps
      // the subdomain increasing: domain [0, 10] with t = 12 gives t1 = [10, 12].
      t0.MakeIncreasing();
      t1.MakeIncreasing();

      double l0 = c.GetLength(t0);
      double l1 = c.GetLength(t1);

      // The two outputs are set independently, so one side may have a value while the other only
      // raises a warning.
      if (RhinoMath.IsValidDouble(l0))
        DA.SetData(0, l0);
      else
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "计算从起始端到参数的长度失败");

      if (RhinoMath.IsValidDouble(l1))
        DA.SetData(1, l1);
      else
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "计算从参数到末尾端的长度失败");
    }

    public override GH_Exposure Exposure
    {
        get { return GH_Exposure.quarternary | GH_Exposure.obscure; }
    }

    public override Guid ComponentGuid
    {
        get { return new Guid("{A1C16251-74F0-400f-9E7C-5E379D739963}"); }
    }

    protected override System.Drawing.Bitmap Icon
    {
        get
        {
            return Resources.CurveLengthParameter_24x24;
        }
    }
  }
}
