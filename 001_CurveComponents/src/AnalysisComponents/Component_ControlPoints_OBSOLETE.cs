/*
 * Hidden component marked Obsolete that extracts only the control point locations and weights of a
 * valid input curve, as two lists of equal length. An invalid curve ends the solve before any
 * output is set. A failed NURBS conversion raises a warning and leaves both lists null when they
 * are written.
 */
using System;
using System.Collections.Generic;
using System.Linq;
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
  public class Component_ControlPoints_OBSOLETE : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the Component_CurveControlPoints class.
    /// </summary>
    public Component_ControlPoints_OBSOLETE()
      : base("控制点", "CP", "Extract the nurbs control points of a curve.", "曲线", "Analysis")
    { }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "至少需要两个有效的不同点。", GH_ParamAccess.item);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
        pManager.AddPointParameter("点", "P", "Nurbs形态的控制点。", GH_ParamAccess.list);
        pManager.AddNumberParameter("权重", "W", "控制点的权重。", GH_ParamAccess.list);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Curve crv = null;
      if (!DA.GetData(0, ref crv)) return;
      // Invalid curves are dropped silently here, with no runtime message, unlike the conversion
      // failure below.
      if (!crv.IsValid) return;

      // These stay null until the conversion succeeds, because they are only allocated once the
      // point count is known.
      List<GH_Point> controlPoints = null;
      List<GH_Number> controlWeights = null;

      NurbsCurve nurb = crv.ToNurbsCurve();
      if (nurb == null)
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "曲线不能被转换为Nurbs曲线");
      else
      {
        //  Length is known in advance, so create lists with that capacity.
        controlPoints = new List<GH_Point>(nurb.Points.Count);
        controlWeights = new List<GH_Number>(nurb.Points.Count);

        // Each control point contributes one location and one weight at the same index, so outputs
        // 0 and 1 stay aligned item for item.
        for (int i = 0; i < nurb.Points.Count; i++)
        {
          ControlPoint pt = nurb.Points[i];

          controlPoints.Add(new GH_Point(pt.Location));
          controlWeights.Add(new GH_Number(pt.Weight));
        }
      }

      DA.SetDataList(0, controlPoints); // Store array into output.
      DA.SetDataList(1, controlWeights);
    }

    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.hidden; }
    }

    public override Guid ComponentGuid
    {
        get { return new Guid("{D7DF7658-E02D-4a48-A345-2195A68DB4EF}"); }
    }

    protected override System.Drawing.Bitmap Icon
    {
        get { return CurveComponents.Properties.Resources.CurveCVs_24x24; }
    }
  }
}
