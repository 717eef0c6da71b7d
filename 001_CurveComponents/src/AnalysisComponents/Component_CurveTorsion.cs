/*
 * Computes a curve's torsion at a given parameter from its first three derivatives: the cross
 * product of the first and second derivatives, dotted with the third, divided by that cross
 * product's squared length. SolveInstance reads the curve and parameter and evaluates the
 * derivatives. On every path that gets past derivative evaluation, it writes the point together
 * with a torsion value, using 0 where the formula has no defined value.
 */
using System;
using Mev = Rhino.Geometry.Vector3d;
using Grasshopper.Kernel;
using Rhino.Geometry;

namespace AnalysisComponents
{
  /// <summary>
  /// Calculate torsion of a curve.
  /// </summary>
  public class Component_CurveTorsion : GH_Component
  {
    /// <summary>
    /// Constructor
    /// </summary>
    public Component_CurveTorsion()
      : base("挠率", "挠率", "求指定参数处曲线的挠率。", "曲线", "Analysis")
    { }
    #region Component I/O
    /// <summary>
    /// Input register
    /// </summary>
    /// <param name="pManager"></param>
    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "要求值的曲线", GH_ParamAccess.item);
      pManager.AddNumberParameter("参数", "t", "曲线区间内要求值的参数", GH_ParamAccess.item);

    }
    /// <summary>
    /// Output register
    /// </summary>
    /// <param name="pManager"></param>
    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddPointParameter("点", "P", "曲线上{t}处的点", GH_ParamAccess.item);
      pManager.AddNumberParameter("挠率", "T", "{t}处的曲率挠率", GH_ParamAccess.item);

    }
    #endregion
    /// <summary>
    /// Solver
    /// </summary>
    /// <param name="DA"></param>
    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Curve crv = null;
      if (!DA.GetData(0, ref crv))
        return;

      double dblParameter = double.NaN;
      if (!DA.GetData(1, ref dblParameter))
        return;
      if (!Rhino.RhinoMath.IsValidDouble(dblParameter))
        return;

      // Asking for 3 derivatives returns four vectors: index 0 is the position and indices 1 to 3
      // are the first to third derivatives. A null result means evaluation failed, and then no
      // output is set.
      Mev[] der = crv.DerivativeAt(dblParameter, 3);
      if (der == null)
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "曲线于此处无法被求值:" + dblParameter);
        return;
      }

      // A zero cross product means the first and second derivatives are parallel or one of them is
      // zero, as on a straight stretch. There is then no osculating plane, so 0 is output.
      Mev n = Mev.CrossProduct(der[1], der[2]);
      if (n.IsZero)
      {
        DA.SetData(0, crv.PointAt(dblParameter));
        DA.SetData(1, 0.0);
        return;
      }

      // Between two vectors, * is the dot product. Example: first derivative (1,0,0), second
      // (0,1,0) and third (0,0,2) give n = (0,0,1), num 2 and den 1, so the torsion is 2.
      double num = n * der[3];
      double den = n * n;
      // Guards the division for a nonzero n whose squared length still evaluates to 0.0.
      if (den == 0.0)
      {
        DA.SetData(0, crv.PointAt(dblParameter));
        DA.SetData(1, 0.0);
        return;
      }
      //Execute algorithm    
      Point3d point_onCurve = crv.PointAt(dblParameter);

      //Assing data to parameters
      DA.SetData(0, point_onCurve);
      DA.SetData(1, num / den);
    }
    /// <summary>
    /// Code Hiding option
    /// </summary>
    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.tertiary | GH_Exposure.obscure; }
    }

    /// <summary>
    /// Get's unique component guid
    /// </summary>
    public override Guid ComponentGuid
    {
      get { return new Guid("{DBE9FCE4-B6B3-465f-9615-34833C4763BD}"); }
    }


    /// <summary>
    /// Component icon
    /// </summary>
    protected override System.Drawing.Bitmap Icon
    {
      get
      {
        return CurveComponents.Properties.Resources.CurveTorsion_24x24;
      }
    }
  }
}
