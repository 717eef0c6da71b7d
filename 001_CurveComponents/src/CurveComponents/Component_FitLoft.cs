using System;
using System.Collections.Generic;
using System.Linq;

using Grasshopper.Kernel;
using Rhino.Geometry;

namespace CurveComponents
{
  public class Component_FitLoft : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the Component_FitLoft class.
    /// </summary>
    public Component_FitLoft()
      : base("拟合放样", "FitLoft",
          "通过拟合一组曲线来创建一个放样。",
          "曲面", "Freeform")
    {
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "截曲线", GH_ParamAccess.list);
      pManager.AddIntegerParameter("U数", "Nu", "顺曲线方向的点数", GH_ParamAccess.item, 15);
      pManager.AddIntegerParameter("U阶数", "Du", "顺曲线方向的阶数", GH_ParamAccess.item, 5);
      pManager.AddIntegerParameter("V阶数", "Dv", "垂直于曲线方向的阶数", GH_ParamAccess.item, 5);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddSurfaceParameter("曲面", "S", "放样结果", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess access)
    {
      // Input
      List<Curve> curves = new List<Curve>();
      int countU = 0;
      int degreeU = 0;
      int degreeV = 0;

      if (!access.GetDataList<Curve>(0, curves)) return;
      if (!access.GetData<int>(1, ref countU)) return;
      if (!access.GetData<int>(2, ref degreeU)) return;
      if (!access.GetData<int>(3, ref degreeV)) return;

      // Prune null curves
      for (int i = curves.Count - 1; i >= 0; i--)
        if (curves[i] == null)
          curves.RemoveAt(i);

      if (curves.Count < 2)
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "放样需要至少两条曲线。");
        return;
      }

      // Sanitise input to prevent crashes
      if (countU < 2) AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "U数必须至少为2。");
      // Counts and degrees are clamped before the surface is built. The U degree is capped at
      // countU - 1 and the V degree at curves - 1. For example, Nu=3 with Du=5 gives degree 2.
      countU = Math.Max(countU, 2);

      if (degreeU < 2) AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "U阶数必须至少为2。");
      if (degreeU > 11) AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "U阶数不能超过11。");
      degreeU = Math.Max(Math.Min(degreeU, 11), 2);

      if (degreeV < 2) AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "V阶数必须至少为2。");
      if (degreeV > 11) AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "V阶数不能超过11。");
      degreeV = Math.Max(Math.Min(degreeV, 11), 2);

      if (degreeU >= countU)
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "U阶数不能超过U数-1");
      degreeU = Math.Min(degreeU, countU - 1);

      if (degreeV >= curves.Count)
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "V阶数不能超过V数-1");
      degreeV = Math.Min(degreeV, curves.Count - 1);

      // Compute
      NurbsSurface lofting = CreatePlanarSurface(degreeU, degreeV, countU, curves.Count);
      // Each control point's X on the unit plane is reused as a normalized length along curve i.
      // Row i of V therefore samples curve i.
      for(int i = 0; i < lofting.Points.CountV; i++)
        for (int j = 0; j < lofting.Points.CountU; j++)
        {
          ControlPoint cpq = lofting.Points.GetControlPoint(j, i);
          double s = cpq.X;
          Point3d p;
          // Values at or beyond 0 and 1 snap to the endpoints, so PointAtNormalizedLength only
          // sees interior values.
          if (s <= 0.0)
            p = curves[i].PointAtStart;
          else if (s >= 1.0)
            p = curves[i].PointAtEnd;
          else
            p = curves[i].PointAtNormalizedLength(s);
          cpq.Location = p;
          lofting.Points.SetControlPoint(j, i, cpq);
        }

      // Output
      access.SetData(0, lofting);
    }
    
    /// <summary>
    /// Create a simple U-oriented plane with a certain number of CVs.
    /// </summary>
    public static NurbsSurface CreatePlanarSurface(int degreeU, int degreeV, int countU, int countV)
    {
      // A unit-square XY plane is rebuilt so its control point X coordinates span 0..1, which
      // SolveInstance reads as sample positions.
      PlaneSurface make = new PlaneSurface(Rhino.Geometry.Plane.WorldXY, new Interval(0, 1), new Interval(0, 1));

      // Create out surface
      NurbsSurface nurbs = make.Rebuild(degreeU, degreeV, countU, countV);

      return nurbs;
    }

    /// <summary>
    /// Create a simple U-oriented plane with a certain basis based on an incoming curve.
    /// </summary>
    public static NurbsSurface CreatePlanarSurface(NurbsCurve basis, int degreeV, int countV)
    {
      // Crude
      PlaneSurface make = new PlaneSurface(Rhino.Geometry.Plane.WorldXY, new Interval(0, 1), new Interval(0, 1));

      // Better
      NurbsSurface nurbs = make.Rebuild(basis.Degree, degreeV, basis.Points.Count, countV);
      // U knots are copied from the basis curve. This relies on the rebuild producing the same
      // knot count as the curve's degree and point count.
      for (int i = 0; i < basis.Knots.Count; i++)
        nurbs.KnotsU[i] = basis.Knots[i];

      return nurbs;
    }

    /// <summary>
    /// Provides an Icon for every component that will be visible in the User Interface.
    /// Icons need to be 24x24 pixels.
    /// </summary>
    protected override System.Drawing.Bitmap Icon
    {
      get { return Properties.Resources.FitLoft_24x24; }
    }

    /// <summary>
    /// Gets the unique ID for this component. Do not change this ID after release.
    /// </summary>
    public override Guid ComponentGuid
    {
      get { return new Guid("{342AA574-1327-4BC2-8DAF-203DA2A45676}"); }
    }

    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.secondary | GH_Exposure.hidden; }
    }
  }
}
