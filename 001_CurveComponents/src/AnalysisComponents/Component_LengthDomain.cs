/*
 * Measures the arc length of a curve between two parameters and treats the interval's direction as
 * a sign, so a decreasing interval yields a negative length.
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
  /// <para>This tool computes the length of a subdomain of a curve.</para>
  /// </summary>
  public class Component_LengthDomain : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the Component_LengthDomain class.
    /// </summary>
    public Component_LengthDomain() : base("长度(区间)", "LenD", "测量曲线子区间的长度。", "曲线", "Analysis") { }

    protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "要测量的曲线", GH_ParamAccess.item);
      pManager.AddIntervalParameter("区间", "D", "要测量的曲线子区间", GH_ParamAccess.item);
    }

    protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
    {
      pManager.AddNumberParameter("长度", "L", "子区间内的曲线长度", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Curve c = null;
      Interval t = Interval.Unset;
      if (!DA.GetData(0, ref c))
        return;
      if (!DA.GetData(1, ref t))
        return;

      // A singleton interval spans no part of the curve, so zero is output directly without
      // calling GetLength.
      if (t.IsSingleton)
      {
        DA.SetData(0, 0.0);
        return;
      }

      // A reversed interval is flipped before measuring and the sign is restored afterwards: D =
      // [5, 2] is measured as [2, 5], and if that length is 3.0 the output is -3.0.
      bool inverted = t.IsDecreasing;
      if (inverted)
        t.MakeIncreasing();

      double l = c.GetLength(t);
      // An unset, NaN or infinite length produces a warning and no output for this item.
      if (RhinoMath.IsValidDouble(l))
      {
        if (inverted)
          DA.SetData(0, -l);
        else
          DA.SetData(0, l);
      }
      else
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "计算曲线子区间的长度失败");
    }

    public override GH_Exposure Exposure
    {
        get { return GH_Exposure.quarternary | GH_Exposure.obscure; }
    }

    public override Guid ComponentGuid
    {
        get { return new Guid("{188EDD02-14A9-4828-A521-34995B0D1E4A}"); }
    }

    protected override System.Drawing.Bitmap Icon
    {
        get
        {
            return Resources.CurveLengthDomain_24x24;
        }
    }
  }
}
