/*
 * Reports a curve's parameter domain and, when an interval is supplied, outputs a copy of the
 * curve reparameterized to that interval. SolveInstance reads the curve and then the optional
 * interval. The second output always carries the domain of the incoming curve, so D shows the
 * domain as it was before any change.
 */
using System;
using Grasshopper.Kernel;
using Rhino;
using Rhino.Geometry;
using Rhino.Runtime;
using Grasshopper.Kernel.Types;
using CurveComponents.Properties;

namespace AnalysisComponents
{
  /// <summary>
  /// <para>This tool measures or sets a curve domain.</para>
  /// </summary>
  public class Component_CurveDomain : GH_Component
  {
    /// <summary>
    /// <para>Initializes a new instance of the Component_CurveDomain class.</para>
    /// </summary>
    public Component_CurveDomain() : base("曲线区间", "CrvDom", "测量并设置此曲线区间", "曲线", "Analysis") { }
    public static readonly Guid _id = new Guid("{CCFD6BA8-ECB1-44DF-A47E-08126A653C51}");

    protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "要测量或修改的曲线", GH_ParamAccess.item);
      pManager.AddIntervalParameter("区间", "D", "(可选)区间，若省略，则不会修改曲线。", GH_ParamAccess.item);
      // Marking D optional lets the component solve with only a curve, in which case it just
      // passes the curve through.
      pManager[1].Optional = true;
    }

    protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "具有新区间的曲线。", GH_ParamAccess.item);
      pManager.AddIntervalParameter("区间", "D", "原始曲线的区间。", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      GH_Curve c = null;
      GH_Interval t = null;
      if (!DA.GetData(0, ref c)) return;
      if (c.Value == null) return;

      DA.GetData(1, ref t);

      // With no interval, or one equal to the current domain, nothing needs reparameterizing, so
      // the input goo is passed on as is.
      if (t == null || c.Value.Domain == t.Value)
      {
        DA.SetData(0, c);
        DA.SetData(1, c.Value.Domain);
        return;
      }

      // The domain is set on a duplicate so the incoming curve object keeps its own
      // parameterization.
      Curve rc = c.Value.DuplicateCurve();
      rc.Domain = t.Value;
      DA.SetData(0, new GH_Curve(rc));
      DA.SetData(1, c.Value.Domain);
    }

    public override Guid ComponentGuid
    {
        get { return _id; }
    }

    public override GH_Exposure Exposure
    {
        get { return GH_Exposure.quarternary | GH_Exposure.obscure; }
    }

    protected override System.Drawing.Bitmap Icon
    {
        get
        {
            return Resources.CurveDomain_24x24;
        }
    }
  }
}
