/*
 * A Grasshopper component that fits a two-arc curve between a start point and tangent and an end
 * point and tangent, with a ratio passed through to the solver. SolveInstance reads the five
 * inputs, returns silently on any missing or invalid value, and hands them to BiArc.Solve, which
 * fills both arcs and the combined curve. DrawViewportWires reads back the first-arc output after
 * solving and draws a marker at the end of each first arc, pointing along its end tangent.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using Rhino;
using Rhino.Geometry;

using CurveComponents.Properties;


namespace CurveComponents
{
  /// <summary>
  /// Component to create a BiArc
  /// </summary>
  public class Component_BiArc : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the BiArc component.
    /// </summary>
    public Component_BiArc()
      : base("双圆弧", "双圆弧", "基于端点和切线创建双圆弧。", "曲线", "Primitive")
    { }

    /// <summary>
    /// Registers all the input parameters for this component.
    /// </summary>
    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddPointParameter("起点", "S", "双圆弧的起点", GH_ParamAccess.item);
      pManager.AddVectorParameter("起始切线", "Ts", "双圆弧起始处的切向量", GH_ParamAccess.item);
      pManager.AddPointParameter("终点", "E", "双圆弧的终点", GH_ParamAccess.item);
      pManager.AddVectorParameter("终点切线", "Te", "双圆弧的末尾处的切向量", GH_ParamAccess.item);
      pManager.AddNumberParameter("比例", "R", "双圆弧段的权重比例", GH_ParamAccess.item, 0.5);
    }

    /// <summary>
    /// Registers all the output parameters for this component.
    /// </summary>
    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddArcParameter("第一个圆弧", "A1", "双圆弧曲线的第一段", GH_ParamAccess.item);
      pManager.AddArcParameter("第二个圆弧", "A2", "双圆弧曲线的第二段", GH_ParamAccess.item);
      pManager.AddCurveParameter("双圆弧", "B", "产生的双圆弧", GH_ParamAccess.item);
      pManager.HideParameter(0);
      pManager.HideParameter(1);
    }

    /// <summary>
    /// This is the method that actually does the work.
    /// </summary>
    protected override void SolveInstance(IGH_DataAccess access)
    {
      // Input variables
      Point3d start_point = Point3d.Unset;
      Point3d end_point = Point3d.Unset;

      Vector3d start_dir = Vector3d.Unset;
      Vector3d end_dir = Vector3d.Unset;

      // Input indices interleave points and tangents (S, Ts, E, Te), so index 1 is the start
      // tangent and index 2 the end point, unlike the declaration order above.
      if (!access.GetData(0, ref start_point)) return;
      if (!access.GetData(1, ref start_dir)) return;
      if (!access.GetData(2, ref end_point)) return;
      if (!access.GetData(3, ref end_dir)) return;

      double parameter = double.NaN;
      if (!access.GetData(4, ref parameter)) return;
      // A NaN or infinite ratio stops the solve without any runtime message.
      if (!RhinoMath.IsValidDouble(parameter)) return;

      if (!start_point.IsValid) return;
      if (!start_dir.IsValid) return;
      if (!end_point.IsValid) return;
      if (!end_dir.IsValid) return;

      // Resulting objects
      Arc arc0;
      Arc arc1;
      Curve curve;

      // The three out values are only written to outputs when the solve reports success.
      bool success = BiArc.Solve(start_point, start_dir,
                            end_point, end_dir, parameter,
                            out arc0, out arc1, out curve);

      if (!success)
      {
        // Returning here leaves all three outputs empty for this iteration.
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "双圆弧无法被拟合");
        return;
      }

      access.SetData(0, arc0);
      access.SetData(1, arc1);
      access.SetData(2, curve);
    }

    public override GH_Exposure Exposure => GH_Exposure.tertiary | GH_Exposure.obscure;

    /// <summary>
    /// Gets the unique ID for this component. Do not change this ID after release.
    /// </summary>
    public override Guid ComponentGuid => new Guid("{75F4B0FD-9721-47b1-99E7-9C098B342E67}");

    /// <summary>
    /// Provides an Icon for the component.
    /// </summary>
    protected override Bitmap Icon => Resources.BiArc_24x24;

    public override void DrawViewportWires(IGH_PreviewArgs args)
    {
      base.DrawViewportWires(args);

      // An empty first-arc output means nothing to mark; this also skips the cast below.
      if (Params.Output[0].VolatileData.IsEmpty)
        return;
      try
      {
        Color wire_color = args.WireColour;
        // The marker takes the selection colour when the component is selected, matching the rest
        // of its preview wires.
        if (Attributes.Selected)
          wire_color = args.WireColour_Selected;
        // The cast assumes output 0 holds a GH_Arc structure; any exception here or below is
        // swallowed, so drawing simply stops.
        GH_Structure<GH_Arc> arcs = (GH_Structure<GH_Arc>)Params.Output[0].VolatileData;
        foreach (List<GH_Arc> list in arcs.Branches)
          if (list != null)
            foreach (GH_Arc arc in list)
              if (arc != null && arc.IsValid)
              {
                Arc a = arc.Value;
                Point3d pt = a.EndPoint;
                // The tangent at EndAngle gives the direction at the arc's end point, which
                // orients the marker.
                Vector3d tngt = a.TangentAt(a.EndAngle);
                args.Display.DrawMarker(pt, tngt, wire_color, 2, 10, -0.5 * Math.PI);
              }
      }
      catch { }
    }
  }
}
