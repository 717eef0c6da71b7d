/*
 * Holds two rotate-about-center-and-axis components. The hidden older one needs every input, takes
 * the angle in radians, and outputs only the rotated geometry. The newer one has defaults for
 * center, axis and angle and honours the angle parameter's degree setting. It makes the geometry
 * optional and also outputs the rotation as transform data. Both rotate a duplicate of the
 * geometry, so the input is left unchanged.
 */
using System;
using Grasshopper.Kernel;
using Rhino.Geometry;
using Rhino;
using Grasshopper.Kernel.Types;

namespace LinearXForms
{
  /// <summary>
  /// Rotates geometry with a plain Rhino Transform matrix and has no transform output. Its hidden
  /// exposure keeps it off the toolbar.
  /// </summary>
  public class Component_Rotate3D_OBSOLETE : GH_Component
  {
    protected override System.Drawing.Bitmap Icon
    {
      get
      {
        return XformComponents.Properties.Resources.Rotate3D_24x24;
      }
    }
    public Component_Rotate3D_OBSOLETE()
      : base("旋转3D", "Rot3D", "绕中心点和轴向量旋转对象。", "变换", "欧式几何")
    {
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
      // This is a plain number parameter, not an angle parameter, so no degree setting exists and
      // the value is always treated as radians.
      pManager.AddNumberParameter("角度", "A", "旋转角度(弧度)", GH_ParamAccess.item);
      pManager.AddPointParameter("中心", "C", "旋转的中心", GH_ParamAccess.item);
      pManager.AddVectorParameter("轴", "X", "旋转的轴", GH_ParamAccess.item, Vector3d.ZAxis);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "已旋转的对象", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      IGH_GeometricGoo geo = null;
      double angle = double.NaN;
      Point3d center = Point3d.Unset;
      Vector3d axis = Vector3d.Unset;
      if (!DA.GetData(0, ref geo))
        return;
      if (!DA.GetData(1, ref angle))
        return;
      if (!DA.GetData(2, ref center))
        return;
      if (!DA.GetData(3, ref axis))
        return;

      if (!RhinoMath.IsValidDouble(angle))
        return;
      if (!center.IsValid)
        return;
      if (!axis.IsValid)
        return;

      // The rotation turns geometry by angle radians about the axis vector through center. The
      // default axis is world Z.
      Rhino.Geometry.Transform xform = Rhino.Geometry.Transform.Rotation(angle, axis, center);

      IGH_GeometricGoo dup = geo.DuplicateGeometry();
      dup = dup.Transform(xform);

      DA.SetData(0, dup);
    }

    public override GH_Exposure Exposure
    {
      // Hidden components do not appear on the toolbar.
      get { return GH_Exposure.hidden; }
    }

    public override Guid ComponentGuid
    {
      get { return new Guid("{955D887B-C83B-4c61-BF35-DF5D4C4ABD9B}"); }
    }
  }

  /// <summary>
  /// Rotates about a center point and an axis vector. It outputs both the rotated geometry and the
  /// rotation as a Grasshopper rotation type.
  /// </summary>
  public class Component_Rotate3D : GH_Component
  {
    bool m_degrees;

    public Component_Rotate3D()
      : base("旋转3D", "Rot3D", "绕中心点和轴向量旋转对象。", "变换", "欧式几何")
    {
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
      pManager.AddAngleParameter("角度", "A", "旋转角度(弧度)", GH_ParamAccess.item, Math.PI / 2);
      pManager.AddPointParameter("中心", "C", "旋转的中心", GH_ParamAccess.item, Point3d.Origin);
      pManager.AddVectorParameter("轴", "X", "旋转的轴", GH_ParamAccess.item, Vector3d.ZAxis);

      // Geometry is optional, so the component can emit just the transform. Angle, center and axis
      // all fall back to defaults of π/2, the origin and world Z.
      pManager[0].Optional = true;
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "已旋转的对象", GH_ParamAccess.item);
      pManager.AddTransformParameter("变换", "X", "变换数据", GH_ParamAccess.item);
    }

    /// <summary>
    /// Input 1 is the angle parameter. Its UseDegrees flag decides below whether the angle is
    /// converted from degrees.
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

      Point3d center = Point3d.Unset;
      if (!DA.GetData<Point3d>(2, ref center))
        return;

      Vector3d axis = Vector3d.Unset;
      if (!DA.GetData<Vector3d>(3, ref axis))
        return;

      if (!RhinoMath.IsValidDouble(angle))
        return;
      if (!center.IsValid)
        return;
      if (!axis.IsValid)
        return;

      // For example, when degrees are selected an input of 180 becomes π.
      if (m_degrees)
        angle = RhinoMath.ToRadians(angle);

      var xform = new Grasshopper.Kernel.Types.Transforms.Rotation(center, axis, angle);
      // The transform is set before the geometry null check, so it is output even without
      // geometry.
      DA.SetData(1, xform);

      if (geo == null)
        return;

      // Rotating a duplicate leaves the input geometry unchanged. ToMatrix turns the rotation type
      // into the matrix that the goo Transform call expects.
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
      get { return new Guid("{3DFB9A77-6E05-4016-9F20-94F78607D672}"); }
    }

    protected override System.Drawing.Bitmap Icon
    {
      get
      {
        return XformComponents.Properties.Resources.Rotate3D_24x24;
      }
    }
  }
}
