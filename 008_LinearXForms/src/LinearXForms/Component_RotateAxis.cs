/*
 * Rotates geometry about a line in space and also outputs the rotation itself. BeforeSolveInstance
 * records whether the angle input is set to degrees. SolveInstance then builds a rotation about
 * the line's start point and unit direction. It always outputs the rotation once the angle and
 * axis are valid. The geometry output is filled only when geometry was supplied.
 */
using System;
using Grasshopper.Kernel;
using Rhino.Geometry;
using Rhino;
using Grasshopper.Kernel.Types;

namespace LinearXForms
{
  public class Component_RotateAxis : GH_Component
  {
    /// <summary>
    /// Set by BeforeSolveInstance from the angle parameter's UseDegrees flag. SolveInstance reads
    /// it when it converts the angle.
    /// </summary>
    bool m_degrees;

    public Component_RotateAxis()
      : base("轴旋转", "RotAx", "所映射至的三角形", "变换", "欧式几何")
    {
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
      pManager.AddAngleParameter("角度", "A", "旋转角度(弧度)", GH_ParamAccess.item, Math.PI / 2);
      pManager.AddLineParameter("轴", "X", "旋转轴", GH_ParamAccess.item, new Line(Point3d.Origin, Point3d.Origin + (10 * Vector3d.XAxis)));

      // The geometry is optional, so the component can be used only to produce the rotation
      // transform.
      pManager[0].Optional = true;
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "已旋转的对象", GH_ParamAccess.item);
      pManager.AddTransformParameter("变换", "X", "变换数据", GH_ParamAccess.item);
    }

    /// <summary>
    /// Input 1 is the angle parameter registered with AddAngleParameter. Its UseDegrees flag is
    /// read before the solution runs.
    /// </summary>
    protected override void BeforeSolveInstance()
    {
      var param = Params.Input[1] as Grasshopper.Kernel.Parameters.Param_Number;
      m_degrees = param.UseDegrees;
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      IGH_GeometricGoo geo = null;
      var geo_valid = DA.GetData<IGH_GeometricGoo>(0, ref geo);

      double angle = double.NaN;
      if (!DA.GetData<double>(1, ref angle))
        return;

      Line axis = Line.Unset;
      if (!DA.GetData<Line>(2, ref axis))
        return;

      if (!RhinoMath.IsValidDouble(angle))
        return;

      if (!axis.IsValid)
        return;

      // When degrees are selected, a typed 90 is converted to π/2 radians before the rotation is
      // built.
      if (m_degrees)
        angle = RhinoMath.ToRadians(angle);

      // The rotation is centered on the axis start point and turns about the axis's unit tangent.
      // With the default axis from the origin along X, it spins geometry about the world X axis.
      var xform = new Grasshopper.Kernel.Types.Transforms.Rotation(axis.From, axis.UnitTangent, angle);
      // The transform is output before the geometry check so that it is still produced when the
      // optional geometry input is empty.
      DA.SetData(1, xform);

      if (geo == null)
        return;

      var dup = geo.DuplicateGeometry();
      dup = dup.Transform(xform.ToMatrix());

      DA.SetData(0, dup);
    }

    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.primary; }
    }

    public override Guid ComponentGuid
    {
      get { return new Guid("{3AC8E589-37F5-477d-AA61-6699702C5728}"); }
    }

    protected override System.Drawing.Bitmap Icon
    {
      get
      {
        return XformComponents.Properties.Resources.RotateAxis_24x24;
      }
    }
  }
}
