/*
 * Hidden component marked Obsolete that outputs the parameter domain of one input curve as an
 * interval.
 */
using System;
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
  public class Component_CurveDomain_OBSOLETE : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the Component_CurveDomain class.
    /// </summary>
    public Component_CurveDomain_OBSOLETE()
      : base("曲线区间", "Dom", "Retrieve the domain of a curve. This component is obsolete.", "曲线", "Analysis")
    { }

    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.hidden; }
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "至少需要两个有效的不同点。", GH_ParamAccess.item);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddIntervalParameter("区间", "D", "曲线区间", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Curve crv = null;
      if (!DA.GetData(0, ref crv)) return;
      // The validity check runs before the domain is read, so an invalid curve leaves the interval
      // output empty without any runtime message, instead of reporting its domain.
      if (!crv.IsValid) return;

      DA.SetData(0, crv.Domain);
    }

    public override Guid ComponentGuid
    {
        get { return new Guid("{15AC45A8-B190-420a-BD66-E78ED6BCFAA4}"); }
    }

    protected override System.Drawing.Bitmap Icon
    {
        // Returns null, so no bitmap is supplied for this hidden component.
        get { return null; }
    }
  }
}
