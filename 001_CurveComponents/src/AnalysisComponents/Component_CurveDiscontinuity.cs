/*
 * Finds the parameters where an input curve breaks a chosen continuity level, and outputs those
 * parameters together with the matching points. The level input (1, 2 or 3) is mapped to a
 * Continuity value. The curve start is then tested as a special case, and the interior is scanned
 * by repeatedly asking the curve for its next discontinuity after the last one found. For open
 * curves the end parameter is appended last. At level 1, an interior hit is kept only if the
 * one-sided first derivatives there are not parallel within the document's angle tolerance. Points
 * are evaluated at the collected parameters in the order they were found.
 */
using System;
using System.Collections.Generic;

using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Geometry;
using Grasshopper.Kernel.Types;

using Rhino;
using Rhino.Geometry;


namespace AnalysisComponents
{
  public class Component_CurveDiscontinuity : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the Component_CurveDiscontinuity class.
    /// </summary>
    public Component_CurveDiscontinuity()
      : base("不连续性", "Disc", "沿曲线查找全部不连续点。", "曲线", "Analysis")
    { }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "要分析的曲线", GH_ParamAccess.item);
      // The default of 1 lets the component solve without a connected level input; the named
      // values below give the three integer choices readable labels.
      pManager.AddIntegerParameter("层级", "L", "要测试的不连续性级别(1=C1, 2=C2, 3=C无穷大)", GH_ParamAccess.item, 1);

      Grasshopper.Kernel.Parameters.Param_Integer multiple = pManager[1] as Grasshopper.Kernel.Parameters.Param_Integer;
      if (multiple != null)
      {
        multiple.AddNamedValue("C1(相切)", 1);
        multiple.AddNamedValue("C2(曲率)", 2);
        multiple.AddNamedValue("C(分析)", 3);
      }
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
        pManager.AddPointParameter("点", "P", "不连续处的点", GH_ParamAccess.list);
        pManager.AddNumberParameter("参数", "t", "不连续处的曲线参数", GH_ParamAccess.list);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Curve crv = null;
      int level = 1;

      if (!DA.GetData(0, ref crv)) return;
      if (!DA.GetData(1, ref level)) return;

      Continuity lev = Continuity.C1_locus_continuous;
      // Any level outside 1 to 3 gives a warning and returns before any output is set; for
      // example, L = 0 yields nothing.
      switch (level)
      {
        case 1: lev = Continuity.C1_locus_continuous; break;
        case 2: lev = Continuity.C2_locus_continuous; break;
        case 3: lev = Continuity.Cinfinity_continuous; break;
        default: AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无效的不连续级别。允许值为：1，2，3"); return;
      }

      double t0 = crv.Domain.Min;
      double t1 = crv.Domain.Max;
      double t = t0;

      double tol = RhinoDoc.ActiveDoc.ModelAngleToleranceRadians;
      List<double> domainDiscon = new List<double>();

      // Depending on the continuity level requested, treat the first point specially (to catch the null case, e.g. periodic)
      switch (lev)
      {
        case Continuity.C1_locus_continuous:
          // On a closed curve the start and end coincide, so the seam only counts as a break when
          // the tangents on either side of it differ; an open curve always reports its start.
          if (crv.IsClosed)
          {
            Vector3d firstVec = crv.TangentAt(t0);
            Vector3d lastVec = crv.TangentAt(t1);
            if (firstVec.IsParallelTo(lastVec, tol) != 1)
              domainDiscon.Add(t0);
          }
          else domainDiscon.Add(t0);
          break;
        case Continuity.C2_locus_continuous:
          if (crv.IsClosed)
          {
            // Only the curvature magnitudes are compared, with a fixed threshold of 1e-6 rather
            // than a document tolerance.
            if (Math.Abs(crv.CurvatureAt(t0).Length - crv.CurvatureAt(t1).Length) > 1e-6)
              domainDiscon.Add(t0);
          }
          else domainDiscon.Add(t0);
          break;
        case Continuity.Cinfinity_continuous:
          // At this level the start is reported for every curve, whether closed or open.
          domainDiscon.Add(t0);
          break;
      }

      while (true)
      {
        double blendTo = 0.0;
        // The search runs from the last found parameter t up to t1, so each call looks for the
        // next break after the previous one, and the loop advances until none remains.
        bool found = crv.GetNextDiscontinuity(lev, t, t1, out blendTo);
        if (!found || Math.Abs(t1 - blendTo) < 4.9407e-320) break; // If we're getting an identically equal number, it's some sort of fencepost error
        t = blendTo;

        // The derivatives just below and just above the break are compared; if they point the same
        // way within tol, the hit is discarded, otherwise it is recorded.
        if (level == 1) // Further examine for a tangential discontinuity to filter out corners 
        {
          CurveEvaluationSide cSideMinus = CurveEvaluationSide.Below;
          CurveEvaluationSide cSidePlus = CurveEvaluationSide.Above;
          Vector3d vec0 = crv.DerivativeAt(blendTo, 1, cSideMinus)[1];
          Vector3d vec1 = crv.DerivativeAt(blendTo, 1, cSidePlus)[1];

          if (vec0.IsParallelTo(vec1, tol) != 1)
            domainDiscon.Add(blendTo);
        }
        else domainDiscon.Add(blendTo);
      }

      // Closed curves skip the end because it coincides with t0, which was already handled before
      // the scan.
      if (!crv.IsClosed) domainDiscon.Add(t1);

      List<GH_Number> paramsDiscon = new List<GH_Number>();
      List<GH_Point> ptsDiscon = new List<GH_Point>();

      foreach (double p in domainDiscon)
      {
        paramsDiscon.Add(new GH_Number(p));
        ptsDiscon.Add(new GH_Point(crv.PointAt(p)));
      }

      DA.SetDataList(0, ptsDiscon);
      DA.SetDataList(1, paramsDiscon);
    }

    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.tertiary; }
    }

    public override Guid ComponentGuid
    {
        get { return new Guid("{269EAA85-9997-4d77-A9BA-4C58CB45C9D3}"); }
    }

    protected override System.Drawing.Bitmap Icon
    {
        get { return CurveComponents.Properties.Resources.Discontinuity_24x24; }
    }
  }
}
