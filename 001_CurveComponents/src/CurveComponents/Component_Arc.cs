using System;
using System.Drawing;

using Grasshopper.Kernel;
using GH_IO.Serialization;
using Rhino;
using Rhino.Geometry;

using CurveComponents.Properties;


namespace CurveComponents
{
  /// <summary>
  /// Component to create a Arc
  /// </summary>
  public class Component_Arc : GH_Component, IGH_InitCodeAware
  {
    /// <summary>
    /// Initializes a new instance of the Arc component.
    /// </summary>
    public Component_Arc()
      : base("圆弧", "圆弧", "创建一个由基准平面，半径和角度区间定义的圆弧。", "曲线", "Primitive")
    { }

    /// <summary>
    /// Init code typed when the component is placed fills input 1, the radius.
    /// </summary>
    public void SetInitCode(string code)
    {
      AssignInitCodeToInputParameter(1, code);
    }

    /// <summary>
    /// Registers all the input parameters for this component.
    /// </summary>
    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddPlaneParameter("平面", "P", "圆弧的基准平面", GH_ParamAccess.item, Plane.WorldXY);
      pManager.AddNumberParameter("半径", "R", "圆弧的半径", GH_ParamAccess.item, 1.0);
      // Angles are in radians; the default 0 to pi gives a half circle, so a unit radius gives
      // length pi.
      pManager.AddIntervalParameter("角度", "A", "圆弧的角度区间", GH_ParamAccess.item, new Interval(0.0, Math.PI));
    }

    /// <summary>
    /// Registers all the output parameters for this component.
    /// </summary>
    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddArcParameter("圆弧", "A", "产生的圆弧", GH_ParamAccess.item);
      pManager.AddNumberParameter("长度", "L", "弧长", GH_ParamAccess.item);
    }

    /// <summary>
    /// This is the method that actually does the work.
    /// </summary>
    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Plane plane = Plane.Unset;
      double radius = double.NaN;
      Interval domain = Interval.Unset;

      if (!DA.GetData(0, ref plane))
        return;
      if (!DA.GetData(1, ref radius))
        return;
      if (!DA.GetData(2, ref domain))
        return;

      if (!plane.IsValid)
        return;
      // The radius is checked only for NaN or infinity here; zero and negative values go on to the
      // arc constructor.
      if (!RhinoMath.IsValidDouble(radius))
        return;
      if (!domain.IsValid)
        return;

      // The placeholder angle of 1.0 radian is replaced by the domain on the next line.
      Arc arc = new Arc(plane, radius, 1.0);
      arc.AngleDomain = domain;
      // A reversed domain such as (pi, 0) can make the arc invalid. It is rebuilt from its end
      // points and start tangent, with the tangent flipped so the arc runs the way the domain
      // asks.
      if (!arc.IsValid)
      {
        Point3d A = arc.StartPoint;
        Point3d B = arc.EndPoint;
        Vector3d TA = arc.TangentAt(arc.StartAngle);
        if (domain.T1 < domain.T0)
          TA.Reverse();
        arc = new Arc(A, TA, B);
      }
      DA.SetData(0, arc);
      DA.SetData(1, arc.Length);
    }

    public override GH_Exposure Exposure => GH_Exposure.tertiary | GH_Exposure.obscure;

    /// <summary>
    /// Gets the unique ID for this component. Do not change this ID after release.
    /// </summary>
    public override Guid ComponentGuid => new Guid("{BB59BFFC-F54C-4682-9778-F6C3FE74FCE3}");

    /// <summary>
    /// Provides an Icon for the component.
    /// </summary>
    protected override Bitmap Icon => Resources.Arc_24x24;
  }
}
