/*
 * Lengthens or shortens a curve at each end by a given distance, where a negative distance trims
 * instead of extending. SolveInstance reads the curve, the style and two lengths, and rejects
 * combinations that would remove more than the whole curve. It maps the integer type to a
 * CurveExtensionStyle and calls the private Extend helper once per end, feeding the result of the
 * first call into the second.
 */
using System;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;
using Rhino.Geometry;

namespace CurveComponents
{
  public class Component_ExtendCurve : GH_Component, IGH_InitCodeAware
  {
    /// <summary>
    /// Initializes a new instance of the Component_ExtendCurve class.
    /// </summary>
    public Component_ExtendCurve()
      : base("延伸曲线", "Ext",
          "通过指定距离延伸曲线。",
          "曲线", "Util")
    {
    }
    void IGH_InitCodeAware.SetInitCode(string code)
    {
      // Init code typed when placing the component goes to both length inputs, L0 and L1.
      AssignInitCodeToInputParameter(2, code);
      AssignInitCodeToInputParameter(3, code);
    }
    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "要被延伸的曲线", GH_ParamAccess.item);
      pManager.AddIntegerParameter("类型", "T", "延伸类型(0=直线,1=圆弧,2=平滑)", GH_ParamAccess.item, 0);
      pManager.AddNumberParameter("始端", "L0", "曲线起始处的延伸长度", GH_ParamAccess.item);
      pManager.AddNumberParameter("末端", "L1", "曲线末尾处的延伸长度", GH_ParamAccess.item);

      Param_Integer param = pManager[1] as Param_Integer;
      if (param != null)
      {
        param.AddNamedValue("直线", (int)CurveExtensionStyle.Line);
        param.AddNamedValue("圆弧", (int)CurveExtensionStyle.Arc);
        param.AddNamedValue("平滑", (int)CurveExtensionStyle.Smooth);
      }
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "已延伸的曲线", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      // Input
      Curve crv = null;
      if (!DA.GetData(0, ref crv)) return;
      int iType = 0;
      if (!DA.GetData(1, ref iType)) return;
      double dStart = 0.0, dEnd = 0.0;
      if (!DA.GetData(2, ref dStart)) return;
      if (!DA.GetData(3, ref dEnd)) return;

      // Check
      double len = crv.GetLength();
      // Rejects cases where the net length would be zero or less; for example, a 10-unit curve
      // with L0 = -4 and L1 = -7 gives -1 and stops with an error.
      if (((len + dStart + dEnd) <= 1e-64)) // Check for overly negative lengths
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "负延伸长度比曲线长。");
        return;
      }

      CurveExtensionStyle iStyle = CurveExtensionStyle.Line;
      // Only 1 and 2 select Arc and Smooth; any other value, including out-of-range ones, stays
      // Line.
      if (iType == 1)
        iStyle = CurveExtensionStyle.Arc;
      if (iType == 2)
        iStyle = CurveExtensionStyle.Smooth;

      Curve ext = crv;
      // When only the start is trimmed, the end is extended first and the start trimmed
      // afterwards; every other combination handles the start first.
      if (dStart < 0.0 && dEnd >= 0.0)
      {
        ext = Extend(ext, dEnd, 1, iStyle);
        ext = Extend(ext, dStart, 0, iStyle);
      }
      else
      {
        ext = Extend(ext, dStart, 0, iStyle);
        ext = Extend(ext, dEnd, 1, iStyle);
      }

      // Extend returns null on null input, so a null from the first call carries through the
      // second call to here.
      if (ext == null)
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "曲线延伸因未知原因失败。");
        return;
      }
      // Output
      DA.SetData(0, ext);
    }

    /// <summary>
    /// Does curve extension.
    /// </summary>
    /// <param name="length">Negative length = trim</param>
    private Curve Extend(Curve crv, double length, int end, CurveExtensionStyle style)
    {
      if (crv == null) return null;
      // Lengths smaller in magnitude than 1e-32 count as zero and return the input curve
      // unchanged.
      if (Math.Abs(length) < 1e-32) return crv;

      if (length < 0.0)
      {
        if (end == 0)
        {
          double length_total = crv.GetLength();
          if (length >= length_total) return null;
          double t;
          // LengthParameter finds the parameter at arc length -length from the start, and the part
          // from there to the domain end is kept; with length -3 on a 10-unit curve, 7 units
          // remain. If the parameter can't be found, the curve is returned untrimmed.
          if (!crv.LengthParameter(-length, out t)) return crv;
          return crv.Trim(t, crv.Domain.T1);
        }
        else
        {
          double length_total = crv.GetLength();
          if (length >= length_total) return null;
          double t;
          // Measures from the start to the total plus length, e.g. 10 + (-3) = 7, and keeps the
          // domain up to that parameter.
          if (!crv.LengthParameter(length_total + length, out t)) return crv;
          return crv.Trim(crv.Domain.T0, t);
        }
      }

      CurveEnd where = CurveEnd.Start;
      if (end != 0) where = CurveEnd.End;
      Curve ext = crv.Extend(where, length, style);

      // A failed extension falls back to the unextended curve rather than null.
      if (ext == null) return crv;
      return ext;
    }
    /// <summary>
    /// Provides an Icon for every component that will be visible in the User Interface.
    /// Icons need to be 24x24 pixels.
    /// </summary>
    protected override System.Drawing.Bitmap Icon
    {
      get { return Properties.Resources.ExtendCurve_24x24; }
    }

    /// <summary>
    /// Gets the unique ID for this component. Do not change this ID after release.
    /// </summary>
    public override Guid ComponentGuid
    {
      get { return new Guid("{62CC9684-6A39-422e-AEFA-ED44643557B9}"); }
    }

    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.primary; }
    }
  }
}
