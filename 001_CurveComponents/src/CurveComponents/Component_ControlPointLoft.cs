/*
 * Builds a NURBS loft whose control net is copied straight from the section curves' own control
 * points, not from points sampled on them. SolveInstance drops null curves, and NormaliseCurves
 * converts each curve to NURBS and raises its degree and point count to the shared maximum. The V
 * degree is then clamped against the curve count. Component_FitLoft.CreatePlanarSurface builds a
 * surface whose U structure follows the first curve, and each curve's control points are written
 * into one row of it.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Grasshopper.Kernel;
using Rhino.Geometry;

namespace CurveComponents
{
  public class Component_ControlPointLoft : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the Component_ControlPointLoft class.
    /// </summary>
    public Component_ControlPointLoft()
      : base("控制点放样", "CPLoft",
          "通过曲线控制点创建放样。",
          "曲面", "Freeform")
    {
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "截曲线", GH_ParamAccess.list);
      pManager.AddIntegerParameter("阶数", "D", "垂直于曲线方向的阶数", GH_ParamAccess.item, 5);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddSurfaceParameter("曲面", "S", "放样结果", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess access)
    {
      // Input
      List<Curve> curves = new List<Curve>();
      int degreeV = 0;
      if (!access.GetDataList<Curve>(0, curves)) return;
      if (!access.GetData<int>(1, ref degreeV)) return;

      // Prune null curves
      for (int i = curves.Count - 1; i >= 0; i--)
        if (curves[i] == null)
          curves.RemoveAt(i);

      NurbsCurve[] normalised = NormaliseCurves(curves);
      if (normalised.Length < 2)
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "放样需要至少两条曲线。");
        return;
      }

      // Sanitise input to prevent crashes
      if (degreeV < 2) AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "阶数必须至少为2。");
      if (degreeV > 11) AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "阶数不能超过11。");
      // Clamped to 2..11 first and then to the curve count minus one, so with two curves the final
      // degree is 1; for example, an input of 5 with three curves becomes 2.
      degreeV = Math.Max(Math.Min(degreeV, 11), 2);
      if (degreeV >= normalised.Length)
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "阶数不能超过曲线数-1");
      degreeV = Math.Min(degreeV, normalised.Length - 1);

      // Orienting and providing U-oriented surface
      NurbsSurface lofting = Component_FitLoft.CreatePlanarSurface(normalised[0], degreeV, curves.Count);
      for (int i = 0; i < lofting.Points.CountV; i++)
        for (int j = 0; j < lofting.Points.CountU; j++)
        {
          ControlPoint cpq = normalised[i].Points[j];
          // Index j runs along the curve (U) and i picks the curve (V), so curve i supplies row i
          // of the net; this relies on every normalised curve having exactly CountU points.
          lofting.Points.SetControlPoint(j, i, cpq);
        }

      // Output
      access.SetData(0, lofting);
    }

    /// <summary>
    /// Double check the curves are NURBS and equally split.
    /// </summary>
    public NurbsCurve[] NormaliseCurves(List<Curve> curves)
    {
      NurbsCurve[] crvs = new NurbsCurve[curves.Count];

      int degree = 0;
      int count = 0;
      for (int i = 0; i < curves.Count; i++)
      {
        crvs[i] = curves[i].ToNurbsCurve();
        // Highest degree and point count across all sections; the count gathered here is
        // provisional.
        degree = Math.Max(degree, crvs[i].Degree);
        count = Math.Max(count, crvs[i].Points.Count);
      }

      // Degree
      for (int i = 0; i < crvs.Length; i++)
        if (crvs[i].Degree < degree)
        {
          AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "至少一条曲线的阶数必须被增加。");
          crvs[i].IncreaseDegree(degree);
        }

      // Recomputed because raising a curve's degree adds control points, so the count gathered
      // before the degree step can be stale.
      count = 0;
      for (int i = 0; i < crvs.Length; i++)
        count = Math.Max(count, crvs[i].Points.Count);

      // Contol Points
      for (int i = 0; i < crvs.Length; i++)
        if (crvs[i].Points.Count < count)
        {
          AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "至少一条曲线的控制点数必须被增加。");
          // Rebuild keeps the shared degree while bringing the point count up to the maximum;
          // curves already at the maximum are left as they are.
          crvs[i] = crvs[i].Rebuild(count, degree, true);
        }

      return crvs;
    }

    protected override System.Drawing.Bitmap Icon
    {
      get { return Properties.Resources.ControlPointLoft_24x24; }
    }

    public override Guid ComponentGuid
    {
      get { return new Guid("{5C270622-EE80-45A4-B07A-BD8FFEDE92A2}"); }
    }

    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.secondary | GH_Exposure.hidden; }
    }
  }
}
