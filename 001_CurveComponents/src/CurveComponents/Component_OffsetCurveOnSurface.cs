/*
 * Offsets a curve across a surface by a given distance and outputs the pieces, joined where
 * possible. Only the first face of the surface input is used. The offset tolerance is the document
 * tolerance capped at 5% of the distance. A failed offset gives a warning and no output, while a
 * failed join outputs the raw pieces with a remark.
 */
using System;

using Grasshopper.Kernel;
using Rhino.Geometry;

namespace CurveComponents
{
  public class Component_OffsetCurveOnSurface : GH_Component, IGH_InitCodeAware
  {
    public Component_OffsetCurveOnSurface()
      : base("曲面上偏移", "OffsetS", "使用指定距离在曲面上偏移曲线", "曲线", "Util")
    { }

    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.secondary | GH_Exposure.obscure; }
    }

    public override Guid ComponentGuid
    {
      get { return new Guid("{B6F5CB51-F260-4c74-BF73-DEB47DE1BF91}"); }
    }

    protected override System.Drawing.Bitmap Icon
    {
      get { return Properties.Resources.OffsetOnSurface_24x24; }
    }

    #region IGH_InitCodeAware implementation
    void IGH_InitCodeAware.SetInitCode(string code)
    {
      // Init code typed when the component is placed goes to the distance input (index 1).
      AssignInitCodeToInputParameter(1, code);
    }
    #endregion

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "要偏移的曲线", GH_ParamAccess.item);
      pManager.AddNumberParameter("距离", "D", "偏移距离", GH_ParamAccess.item, 1.0);
      pManager.AddSurfaceParameter("曲面", "S", "用于偏移操作的曲面", GH_ParamAccess.item);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "产生的偏移", GH_ParamAccess.list);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      // Retrieve Curve
      Curve inCurve = null;
      if (!DA.GetData(0, ref inCurve))
        return;

      // Retrieve Distance
      double distance = Double.NaN;
      if (!DA.GetData(1, ref distance))
        return;

      // Retrieve Surface
      Brep brep = null;
      if (!DA.GetData(2, ref brep))
        return;

      // Distance is NaN
      if (!Rhino.RhinoMath.IsValidDouble(distance))
        return;

      // Zero Offset
      if (distance == 0.0)
      {
        // A zero distance returns the input curve as a one-item list, matching the list output.
        DA.SetDataList(0, new Curve[] { inCurve });
        return;
      }
      
      double tol = Grasshopper.Kernel.GH_Component.DocumentTolerance();
      // Example: with a document tolerance of 0.01 and a distance of -0.1, the tolerance becomes
      // min(0.01, 0.005) = 0.005.
      tol = Math.Min(tol, Math.Abs(distance) * 0.05);

      Curve[] curves = inCurve.OffsetOnSurface(brep.Faces[0], distance, tol);
      if (curves != null)
      {
        // This join uses no explicit tolerance, unlike the document-tolerance join in the join
        // component.
        var joined = Curve.JoinCurves(curves);
        if (joined != null)
          DA.SetDataList(0, joined);
        else
        {
          AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "偏移成功，但组合失败。输出可能是分段。"); 
          DA.SetDataList(0, curves);
        }
      }
      else
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "曲线偏移失败。"); 
      }
    }
  }
}
