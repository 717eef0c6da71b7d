/*
 * Grasshopper component that converts one input curve to its NURBS form and outputs three lists:
 * control point locations, their weights, and the knot vector. SolveInstance reads the curve,
 * fills the lists from the NURBS curve, and writes them to outputs 0, 1 and 2 in that order. If
 * the conversion fails, a warning is raised and all three outputs receive empty lists.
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
  public class Component_ControlPoints : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the Component_ControlPoints class.
    /// </summary>
    public Component_ControlPoints()
      : base("控制点", "CP", "提取曲线的nurbs控制点和节点。", "曲线", "Analysis")
    { }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      // Item access means SolveInstance runs once per curve in the incoming data, so each curve
      // yields its own set of output lists.
      pManager.AddCurveParameter("曲线", "C", "要求值的曲线", GH_ParamAccess.item);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
        pManager.AddPointParameter("点", "P", "Nurbs形态的控制点。", GH_ParamAccess.list);
        pManager.AddNumberParameter("权重", "W", "控制点的权重。", GH_ParamAccess.list);
        pManager.AddNumberParameter("节点", "K", "Nurbs形态的节点向量", GH_ParamAccess.list);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Curve crv = null;
      if (!DA.GetData(0, ref crv)) return;

      // The lists start empty and are written out on every path past the input read, so a failed
      // conversion still produces three empty outputs rather than leaving them unset.
      List<GH_Point> controlPoints = new List<GH_Point>();
      List<GH_Number> controlWeights = new List<GH_Number>();
      List<GH_Number> knotValues = new List<GH_Number>();

      NurbsCurve nurb = crv.ToNurbsCurve();
      if (nurb == null)
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "曲线不能被转换为Nurbs曲线");
      else
      {
        for (int i = 0; i < nurb.Points.Count; i++)
        {
          ControlPoint pt = nurb.Points[i];
          controlPoints.Add(new GH_Point(pt.Location));
          controlWeights.Add(new GH_Number(pt.Weight));
        }
        // The knots are walked in their own loop because their count differs from the point count;
        // for example, a degree 3 curve with 4 control points has 6 knots in this representation.
        for (int i = 0; i < nurb.Knots.Count; i++)
        {
          knotValues.Add(new GH_Number(nurb.Knots[i]));
        }
      }

      DA.SetDataList(0, controlPoints); // Store array into output.
      DA.SetDataList(1, controlWeights);
      DA.SetDataList(2, knotValues);
    }

    public override GH_Exposure Exposure
    {
        get { return GH_Exposure.secondary | GH_Exposure.obscure; }
    }

    public override Guid ComponentGuid
    {
        get { return new Guid("{424EB433-2B3A-4859-BEAF-804D8AF0AFD7}"); }
    }

    protected override System.Drawing.Bitmap Icon
    {
        get { return CurveComponents.Properties.Resources.CurveCVs_24x24; }
    }
  }
}
