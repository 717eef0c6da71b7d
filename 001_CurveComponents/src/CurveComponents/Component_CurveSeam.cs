/*
 * Moves the seam of a closed curve to a chosen parameter while keeping the curve's parameter
 * range. SolveInstance reads the curve and the parameter. An open curve is passed through
 * unchanged with a remark; a closed one goes through ChangeClosedCurveSeam, and on success its
 * saved domain is put back.
 */
using System;

using Grasshopper.Kernel;
using Rhino.Geometry;

namespace CurveComponents
{
  public class Component_CurveSeam : GH_Component
  {
    public Component_CurveSeam()
      : base("接缝", "Seam", "调整封闭曲线的接缝。", "曲线", "Util")
    { }

    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.secondary | GH_Exposure.obscure; }
    }

    public override Guid ComponentGuid
    {
      get { return new Guid("{42AD8DC1-B0C0-40df-91F5-2C46E589E6C2}"); }
    }

    protected override System.Drawing.Bitmap Icon
    {
      get { return Properties.Resources.AdjustSeam_24x24; }
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "要调整的曲线", GH_ParamAccess.item);
      pManager.AddNumberParameter("接缝", "t", "新接缝的参数", GH_ParamAccess.item);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "已调整的曲线", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Curve curve = null;
      double parameter = 0.0;

      if (!DA.GetData(0, ref curve))
        return;
      if (!DA.GetData(1, ref parameter))
        return;

      // Only closed curves have a seam that can move, so open input is returned as it came in.
      if (!curve.IsClosed)
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "曲线未封闭，此接缝无法被调整"); 
        DA.SetData(0, curve);
        return;
      }

      // The domain is saved before the seam change so that a successful result keeps the same
      // parameter range as the input; on failure it is output without resetting.
      var domain = curve.Domain;

      if (!curve.ChangeClosedCurveSeam(parameter))
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "曲线接缝因未知原因调整失败"); 
      }
      else
        curve.Domain = domain;

      DA.SetData(0, curve);
    }
  }
}
