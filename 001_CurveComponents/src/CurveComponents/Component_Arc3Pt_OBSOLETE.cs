using System;

using Grasshopper.Kernel;
using Rhino.Geometry;

using CurveComponents.Properties;


namespace CurveComponents
{
  /// <summary>
  /// Component to create a Arc3Pt
  /// </summary>
  public class Component_Arc3Pt_OBSOLETE : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the Arc3Pt component.
    /// </summary>
    public Component_Arc3Pt_OBSOLETE()
      : base("Arc 3Pt [OBSOLETE]", "圆弧", "通过三个点创建一个圆弧。", "曲线", "Primitive")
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
      pManager.AddCurveParameter("圆弧", "A", "产生的圆弧", GH_ParamAccess.item);
      pManager.AddPlaneParameter("平面", "P", "圆弧平面", GH_ParamAccess.item);
      pManager.AddNumberParameter("半径", "R", "圆弧半径", GH_ParamAccess.item);
      // Output 1 (the plane) is registered but hidden from preview, so only the arc and radius
      // draw in the viewport.
      pManager.HideParameter(1);
    }

    /// <summary>
    /// Kept hidden so existing definitions still load by this ID while new ones use the tertiary
    /// version.
    /// </summary>
    public override GH_Exposure Exposure => GH_Exposure.hidden;

    /// <summary>
    /// This is the method that actually does the work.
    /// </summary>
    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Point3d pointA = Point3d.Unset;
      Point3d pointB = Point3d.Unset;
      Point3d pointC = Point3d.Unset;

      // Any missing input ends the solve with no outputs, so collinear or missing data leaves the
      // outputs empty.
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

      // No validity check follows, so collinear points yield an invalid arc that is still written
      // to all three outputs.
      Arc arc = new Arc(pointA, pointB, pointC);
      DA.SetData(0, arc);
      DA.SetData(1, arc.Plane);
      DA.SetData(2, arc.Radius);
    }

    /// <summary>
    /// Provides an Icon for the component.
    /// </summary>
    protected override System.Drawing.Bitmap Icon => Resources.Arc3Pt_24x24;

    /// <summary>
    /// Gets the unique ID for this component. Do not change this ID after release.
    /// </summary>
    public override Guid ComponentGuid => new Guid("{32C57B97-B653-47dd-B78F-121E89FDD01C}");
  }
}
