using System;

using Grasshopper.Kernel;
using Rhino.Geometry;

namespace AnalysisComponents
{
  /// <summary>
  /// Evaluates a curve and returns the position, tangent and angle between tangents.
  /// </summary>
  public class Component_EvaluateCurve : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the Component_EvaluateCurve class.
    /// </summary>
    public Component_EvaluateCurve()
      : base("求值曲线", "Eval", "求指定参数处曲线的值。", "曲线", "Analysis")
    {
    }

    /// <summary>
    /// Registers all the input parameters for this component.
    /// </summary>
    protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
    {
      // Curve first, then parameter: a saved file connects wires by input index, so reordering
      // breaks existing definitions.
      pManager.AddCurveParameter("曲线", "C", "要求值的曲线", GH_ParamAccess.item);
      pManager.AddNumberParameter("参数", "t", "曲线区间内要求值的参数", GH_ParamAccess.item);
    }

    /// <summary>
    /// Registers all the output parameters for this component.
    /// </summary>
    protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
    {
      pManager.AddPointParameter("点", "P", "在曲线上{t}处的点", GH_ParamAccess.item);
      pManager.AddVectorParameter("切向", "T", "{t}处的切向量", GH_ParamAccess.item);
      pManager.AddNumberParameter("角度", "A", "在{t}处连入和连出曲线的角度(弧度)", GH_ParamAccess.item);
    }

    /// <summary>
    /// This is the method that actually does the work.
    /// </summary>
    protected override void SolveInstance(IGH_DataAccess DA)
    {
      //-----------------------------------------------------------------------
      //Declare input variables.
      //-----------------------------------------------------------------------
      Curve c = null;
      if (!DA.GetData(0, ref c)) { return; }

      double t = 0;
      if (!DA.GetData(1, ref t)) { return; }
      if (!Rhino.RhinoMath.IsValidDouble(t)) { return; }

      //Check if the parameter is number inside the domain.
      Interval d = c.Domain;
      // Allows 1e-12 of slack so a parameter that lands just past a domain end through rounding
      // still counts as inside. Outside values still run; they only add a warning.
      if ((t < d.Min - 1e-12) || (t > d.Max + 1e-12))
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "参数在曲线区间之外，结果可能是不可预知的。");

      //-----------------------------------------------------------------------
      // Compute input parameters
      //-----------------------------------------------------------------------
      Vector3d vTangent_in, vTangent_out;

      //Account for closed curves' start/end.
      bool closedEnd = false;
      if (c.IsClosed)
      {
        // On a closed curve, T0 and T1 are the same point (the seam). Either end value is treated
        // as the seam, so the angle compares the end of the curve with its start.
        closedEnd = (Math.Abs(t - d.T0) < 1e-12 || Math.Abs(t - d.T1) < 1e-12);
      }

      if (closedEnd)
      {
        // Approaching T1 from below and leaving T0 from above gives the incoming and outgoing
        // tangents across the seam.
        vTangent_in = c.DerivativeAt(d.T1, 1, CurveEvaluationSide.Below)[1];
        vTangent_out = c.DerivativeAt(d.T0, 1, CurveEvaluationSide.Above)[1];
      }
      else
      {
        // Evaluating from both sides picks up a kink. On a smooth stretch the two tangents match
        // and the angle is 0.
        vTangent_in = c.DerivativeAt(t, 1, CurveEvaluationSide.Below)[1];
        vTangent_out = c.DerivativeAt(t, 1, CurveEvaluationSide.Above)[1];
      }
      // Both tangents must be unit length so that the chord between their tips depends only on the
      // angle.
      vTangent_in.Unitize();
      vTangent_out.Unitize();

      // The tips of two unit vectors at angle θ are 2·sin(θ/2) apart, so θ = 2·asin(d/2).
      // Perpendicular tangents give d = √2 and θ = 2·asin(0.707) = π/2.
      Point3d a = Point3d.Origin + vTangent_in;
      Point3d b = Point3d.Origin + vTangent_out;

      //Compute the angle in radians
      double angle = 2.0 * Math.Asin(a.DistanceTo(b) * 0.5);

      //-----------------------------------------------------------------------
      //Assign output variables.
      //-----------------------------------------------------------------------
      DA.SetData(0, c.PointAt(t));
      // This is the ordinary tangent at t, not either one-sided tangent used for the angle.
      DA.SetData(1, c.TangentAt(t));
      DA.SetData(2, angle);
    }

    /// <summary>
    /// Gets the exposure of this component.
    /// </summary>
    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.tertiary; }
    }

    /// <summary>
    /// Gets the unique ID for this component. Do not change this ID after release.
    /// </summary>
    public override Guid ComponentGuid
    {
      get { return new Guid("{FC6979E4-7E91-4508-8E05-37C680779751}"); }
    }

    /// <summary>
    /// Gets the component icon.
    /// </summary>
    protected override System.Drawing.Bitmap Icon
    {
      get
      {
        return CurveComponents.Properties.Resources.CurveEvaluate_24x24;
      }
    }
  }
}
