using System;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;

using CurveComponents.Properties;


namespace CurveComponents
{
  /// <summary>
  /// Component to create a ArcSED
  /// </summary>
  public class Component_ArcSED : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the ArcSED component.
    /// </summary>
    public Component_ArcSED()
      : base("圆弧SED", "圆弧", "创建由起点、终点和切线向量定义的圆弧。", "曲线", "Primitive")
    { }

    /// <summary>
    /// Registers all the input parameters for this component.
    /// </summary>
    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddPointParameter("始端", "S", "圆弧的起点", GH_ParamAccess.item);
      pManager.AddPointParameter("末端", "E", "圆弧的终点", GH_ParamAccess.item);
      pManager.AddVectorParameter("方向", "D", "起始处的方向(切线)", GH_ParamAccess.item);
    }

    /// <summary>
    /// Registers all the output parameters for this component.
    /// </summary>
    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      // A geometry output so the fallback can send a GH_Line in place of an arc.
      pManager.AddGeometryParameter("圆弧", "A", "产生的圆弧", GH_ParamAccess.item);
      pManager.AddPlaneParameter("平面", "P", "圆弧平面", GH_ParamAccess.item);
      pManager.AddNumberParameter("半径", "R", "圆弧半径", GH_ParamAccess.item);
      pManager.HideParameter(1);
    }

    public override GH_Exposure Exposure => GH_Exposure.tertiary;

    /// <summary>
    /// This is the method that actually does the work.
    /// </summary>
    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Point3d pointStart = Point3d.Unset;
      Point3d pointEnd = Point3d.Unset;
      Vector3d tangentStart = Vector3d.Unset;

      if (!DA.GetData(0, ref pointStart))
        return;
      if (!DA.GetData(1, ref pointEnd))
        return;
      if (!DA.GetData(2, ref tangentStart))
        return;

      if (!pointStart.IsValid)
        return;
      if (!pointEnd.IsValid)
        return;
      if (!tangentStart.IsValid)
        return;

      Arc arc = Component_PolyArc.ARC_SED(pointStart, pointEnd, tangentStart);
      if (arc.IsValid)
      {
        DA.SetData(0, new GH_Arc(arc));
        DA.SetData(1, arc.Plane);
        DA.SetData(2, arc.Radius);
      }
      else
      {
        // An invalid result, for example when the tangent points along start to end, falls back to
        // a straight line with an infinite radius.
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "输入没有产生适当的圆弧");
        Vector3d vplane = pointEnd - pointStart;
        // When the start and end coincide the X axis stands in, so the plane can still be built.
        if (vplane.IsTiny(1e-16))
          vplane = Vector3d.XAxis;
        // Copied first, then made perpendicular, so the plane gets a second axis that does not
        // match the first.
        Vector3d vnormal = vplane; vnormal.PerpendicularTo(vplane);
        DA.SetData(0, new GH_Line(new Line(pointStart, pointEnd)));
        DA.SetData(1, new Plane(pointStart, vplane, vnormal));
        DA.SetData(2, double.PositiveInfinity);
      }
    }

    /// <summary>
    /// Gets the unique ID for this component. Do not change this ID after release.
    /// </summary>
    public override Guid ComponentGuid => new Guid("{9D2583DD-6CF5-497c-8C40-C9A290598396}");

    /// <summary>
    /// Provides an Icon for the component.
    /// </summary>
    protected override System.Drawing.Bitmap Icon => Resources.ArcSED_24x24;
  }
}
