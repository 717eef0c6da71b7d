using System;
using System.Drawing;

using Grasshopper.Kernel;
using Rhino;
using Rhino.Geometry;

using CurveComponents.Properties;


namespace CurveComponents
{
  /// <summary>
  /// Component to create a Arc2
  /// </summary>
  public class Component_Arc2 : GH_Component, IGH_InitCodeAware
  {
    /// <summary>
    /// Initializes a new instance of the Arc2 component.
    /// </summary>
    public Component_Arc2()
      : base("修改圆弧", "ModArc", "基于另一个圆弧创建圆弧。", "曲线", "Primitive")
    { }

    public void SetInitCode(string code)
    {
      // Init code typed when the component is placed fills input 1, the new radius.
      AssignInitCodeToInputParameter(1, code);
    }

    /// <summary>
    /// Registers all the input parameters for this component.
    /// </summary>
    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddArcParameter("圆弧", "A", "基准圆弧", GH_ParamAccess.item);
      pManager.AddNumberParameter("半径", "R", "(可选)新半径", GH_ParamAccess.item);
      pManager.AddIntervalParameter("角度", "A", "(可选)新角度区间", GH_ParamAccess.item);
      pManager[1].Optional = true;
      pManager[2].Optional = true;
    }

    /// <summary>
    /// Registers all the output parameters for this component.
    /// </summary>
    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddArcParameter("圆弧", "A", "已修改的圆弧", GH_ParamAccess.item);
    }

    /// <summary>
    /// This is the method that actually does the work.
    /// </summary>
    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Arc arc = Arc.Unset;
      double radius = double.NaN;
      Interval domain = Interval.Unset;

      if (!DA.GetData(0, ref arc))
        return;
      // Radius and domain are optional; if they are not supplied they stay NaN or Unset and the
      // checks below skip them.
      DA.GetData(1, ref radius);
      DA.GetData(2, ref domain);

      if (RhinoMath.IsValidDouble(radius))
      {
        // The error is reported but the radius is still assigned, so the arc is output even with a
        // zero or negative radius.
        if (radius <= 0)
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "圆弧半径应大于零");
        arc.Radius = radius;
      }

      if (domain.IsValid)
      {
        // A singleton domain such as (1, 1) is reported as an error but still assigned.
        if (domain.IsSingleton)
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "圆弧角度区间不能是单元素集合");
        arc.AngleDomain = domain;
      }

      DA.SetData(0, arc);
    }

    public override GH_Exposure Exposure => GH_Exposure.tertiary | GH_Exposure.obscure;

    /// <summary>
    /// Gets the unique ID for this component. Do not change this ID after release.
    /// </summary>
    public override Guid ComponentGuid => new Guid("{9D8DEC9C-3FD1-481c-9C3D-75EA5E15EB1A}");

    /// <summary>
    /// Provides an Icon for the component.
    /// </summary>
    protected override Bitmap Icon => Resources.AdjustArc_24x24;

    /// <summary>
    /// Only calls the base drawing; no extra markers are added for this component.
    /// </summary>
    public override void DrawViewportWires(IGH_PreviewArgs args)
    {
      base.DrawViewportWires(args);
    }
  }
}
