/*
 * Reflects geometry across a plane. The hidden component needs both inputs and uses the plane
 * mirror matrix. Its replacement defaults to the world YZ plane, makes geometry optional and emits
 * the reflection as a Grasshopper transform, which can be used downstream without any geometry.
 */
using System;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;
using ITransform = Grasshopper.Kernel.Types.Transforms.ITransform;

namespace LinearXForms
{
  #region Speaker

  //             ___
  //
  // .   _______[___]_______       ,
  // + .   [____________]   ;       \\  O oO o O
  //      /|            |\
  //       |   |    |   |
  //       |   |    |   |
  //        \_/      \_/
  //        |-|______|-|
  //       <===========>
  //      (_)   (__)   O

  #endregion Speaker

  public class Component_Mirror_OBSOLETE : GH_Component
  {
    // THIS COMPONENT IS OBSOLETE!

    public Component_Mirror_OBSOLETE()
      : base("Mirror", "Mirror", "镜像一个对象", "变换", "欧式几何")
    { }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
      pManager.AddPlaneParameter("平面", "P", "镜像平面", GH_ParamAccess.item);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "已镜像的几何体", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      IGH_GeometricGoo geometry = null;
      Plane mirror = Plane.Unset;

      // A missing geometry or plane, or an invalid plane, ends the solve without output.
      if (!DA.GetData<IGH_GeometricGoo>(0, ref geometry)) { return; }
      if (!DA.GetData(1, ref mirror)) { return; }
      if (!mirror.IsValid) { return; }

      // The duplicate is what gets transformed, so the input goo is not changed.
      IGH_GeometricGoo geo = geometry.DuplicateGeometry();
      geo = geo.Transform(Transform.Mirror(mirror));
      DA.SetData(0, geo);
    }

    public override GH_Exposure Exposure
    { get { return GH_Exposure.hidden; } }

    public override Guid ComponentGuid
    { get { return new Guid("{A70BDAC1-1ED2-40d3-B687-3437BC150AF0}"); } }

    protected override System.Drawing.Bitmap Icon
    { get { return XformComponents.Properties.Resources.Mirror_24x24; } }
  }

  public class Component_Mirror : GH_Component
  {
    #region Constructors

    public Component_Mirror()
      : base("镜像", "Mirror", "镜像一个对象", "变换", "欧式几何")
    { }

    #endregion Constructors

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
      // World YZ has its normal along world X, so by default a point (3,2,1) maps to (−3,2,1).
      pManager.AddPlaneParameter("平面", "P", "镜像平面", GH_ParamAccess.item, Plane.WorldYZ);
      pManager[0].Optional = true;
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "已镜像的几何体", GH_ParamAccess.item);
      pManager.AddTransformParameter("变换", "X", "变换数据", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      IGH_GeometricGoo geometry = null;
      // The return value is ignored: with no geometry the solve continues and only the transform
      // output is filled.
      DA.GetData<IGH_GeometricGoo>(0, ref geometry);    // Geometry is optional.

      Plane mirror = Plane.Unset;
      if (!DA.GetData(1, ref mirror)) { return; }
      if (!mirror.IsValid) { return; }

      // Scaling by 1 along the plane's X and Y and by −1 along its Z, about the plane's origin, is
      // a reflection across the plane. The transform object keeps the plane and the three factors
      // rather than only a matrix.
      ITransform xform = new Grasshopper.Kernel.Types.Transforms.Scale(mirror, 1.0, 1.0, -1.0);
      DA.SetData(1, xform);

      if (null == geometry) { return; } //If no geometry is specified, we are done.

      IGH_GeometricGoo geo = geometry.DuplicateGeometry();
      // ToMatrix turns the transform object into the 4×4 matrix that the geometry goo's Transform
      // takes.
      geo = geo.Transform(xform.ToMatrix());
      DA.SetData(0, geo);
    }

    public override GH_Exposure Exposure
    { get { return GH_Exposure.primary; } }

    public override Guid ComponentGuid
    { get { return new Guid("{F12DAA2F-4FD5-48c1-8AC3-5DEA476912CA}"); } }

    protected override System.Drawing.Bitmap Icon
    { get { return XformComponents.Properties.Resources.Mirror_24x24; } }
  }
}
