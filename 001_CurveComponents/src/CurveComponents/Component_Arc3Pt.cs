using System;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;

using CurveComponents.Properties;


namespace CurveComponents
{
  /// <summary>
  /// Component to create a Arc3Pt
  /// </summary>
  public class Component_Arc3Pt : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the Arc3Pt component.
    /// </summary>
    public Component_Arc3Pt()
      : base("圆弧3点", "圆弧", "通过三个点创建一个圆弧。", "曲线", "Primitive")
    { }

    /// <summary>
    /// Registers all the input parameters for this component.
    /// </summary>
    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddPointParameter("点A", "A", "圆弧的起点", GH_ParamAccess.item);
      pManager.AddPointParameter("点B", "B", "圆弧上的点", GH_ParamAccess.item);
      pManager.AddPointParameter("点C", "C", "圆弧的终点", GH_ParamAccess.item);
    }

    /// <summary>
    /// Registers all the output parameters for this component.
    /// </summary>
    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      // A geometry output rather than an arc output, so the same parameter can carry either a
      // GH_Arc or the GH_Line fallback.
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
      Point3d pointA = Point3d.Unset;
      Point3d pointB = Point3d.Unset;
      Point3d pointC = Point3d.Unset;

      if (!DA.GetData(0, ref pointA))
        return;
      if (!DA.GetData(1, ref pointB))
        return;
      if (!DA.GetData(2, ref pointC))
        return;

      if (!pointA.IsValid)
        return;
      if (!pointB.IsValid)
        return;
      if (!pointC.IsValid)
        return;

      Arc arc = new Arc(pointA, pointB, pointC);
      if (arc.IsValid)
      {
        DA.SetData(0, new GH_Arc(arc));
        DA.SetData(1, arc.Plane);
        DA.SetData(2, arc.Radius);
      }
      else
      {
        // For collinear points the output is a line from A to C, with an infinite radius as the
        // limit of a straight segment.
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "共线点产生线段而非圆弧");
        Vector3d vplane = pointB - pointA;
        // When A and B coincide the direction has no length, so the X axis is used to keep the
        // plane constructible.
        if (vplane.IsTiny(1e-16))
          vplane = Vector3d.XAxis;
        // The second axis starts as a copy of the first and is then turned perpendicular, so the
        // plane has two independent axes.
        Vector3d vnormal = vplane; vnormal.PerpendicularTo(vplane);
        DA.SetData(0, new GH_Line(new Line(pointA, pointC)));
        DA.SetData(1, new Plane(pointA, vplane, vnormal));
        DA.SetData(2, double.PositiveInfinity);
      }
    }

    /// <summary>
    /// Gets the unique ID for this component. Do not change this ID after release.
    /// </summary>
    public override Guid ComponentGuid => new Guid("{9FA1B081-B1C7-4a12-A163-0AA8DA9FF6C4}");

    /// <summary>
    /// Provides an Icon for the component.
    /// </summary>
    protected override System.Drawing.Bitmap Icon => Resources.Arc3Pt_24x24;
  }
}
