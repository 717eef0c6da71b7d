using System;

using Grasshopper.Kernel;
using Rhino.Geometry;

using CurveComponents.Properties;


namespace CurveComponents
{
  /// <summary>
  /// Component to create a ArcSED
  /// </summary>
  public class Component_ArcSED_OBSOLETE : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the ArcSED component.
    /// </summary>
    public Component_ArcSED_OBSOLETE()
      : base("Arc SED [OBSOLETE]", "圆弧", "创建由起点、终点和切线向量定义的圆弧。", "曲线", "Primitive")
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
      pManager.AddCurveParameter("圆弧", "A", "产生的圆弧", GH_ParamAccess.item);
      pManager.AddPlaneParameter("平面", "P", "圆弧平面", GH_ParamAccess.item);
      pManager.AddNumberParameter("半径", "R", "圆弧半径", GH_ParamAccess.item);
      // Index 1 is the plane output; hiding it keeps the preview to the arc curve.
      pManager.HideParameter(1);
    }

    /// <summary>
    /// Hidden so saved files that reference this ID still open, while the tertiary ArcSED replaces
    /// it on the toolbar.
    /// </summary>
    public override GH_Exposure Exposure => GH_Exposure.hidden;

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

      // The arc is built by the shared ARC_SED helper so this and the visible version agree; when
      // it gives an invalid arc nothing is output.
      Arc arc = Component_PolyArc.ARC_SED(pointStart, pointEnd, tangentStart);
      if (!arc.IsValid)
        return;
      DA.SetData(0, arc);
      DA.SetData(1, arc.Plane);
      DA.SetData(2, arc.Radius);
    }

    /// <summary>
    /// Provides an Icon for the component.
    /// </summary>
    protected override System.Drawing.Bitmap Icon => Resources.ArcSED_24x24;

    /// <summary>
    /// Gets the unique ID for this component. Do not change this ID after release.
    /// </summary>
    public override Guid ComponentGuid => new Guid("{F17C37AE-B44A-481a-BD65-B4398BE55EC8}");
  }
}
