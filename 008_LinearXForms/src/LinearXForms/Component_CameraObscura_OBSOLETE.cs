/*
 * Two Grasshopper components apply a scaled point reflection through a chosen point. Each point x
 * goes to P − F·(x − P), so F = 1 mirrors geometry through P, a larger F also enlarges it, and F =
 * 0 collapses it onto P. The hidden component requires geometry and outputs only the transformed
 * copy. Its replacement makes geometry optional and always emits the transform, so the transform
 * can feed other components. Both build the same 4×4 matrix and transform a duplicate, so the
 * input goo is left as it was.
 */
using System;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino;
using Rhino.Geometry;
using ITransform = Grasshopper.Kernel.Types.Transforms.ITransform;

namespace LinearXForms
{
  #region Speaker

  //                .  ,
  // .   _______  \//  _______
  //    (______ \ ;  //______)
  //      \______\;//______/
  //             `"`

  #endregion Speaker

  public class Component_CameraObscura_OBSOLETE : GH_Component
  {
    // THIS COMPONENT IS OBSOLETE!

    public Component_CameraObscura_OBSOLETE()
      : base("照相暗盒", "CO", "相机暗箱(点镜像)变换。", "变换", "变形")
    { }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
      pManager.AddPointParameter("点", "P", "变形点", GH_ParamAccess.item, Point3d.Origin);
      pManager.AddNumberParameter("系数", "F", "缩放系数", GH_ParamAccess.item, 1.0);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "已镜像的几何体", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      IGH_GeometricGoo geometry = null;
      Point3d mirrorPoint = Point3d.Unset;
      double factor = double.NaN;

      // A missing input, an unset or invalid point, or a NaN or infinite factor ends the solve
      // with no output.
      if (!DA.GetData<IGH_GeometricGoo>(0, ref geometry)) { return; }
      if (!DA.GetData(1, ref mirrorPoint)) { return; }
      if (!DA.GetData(2, ref factor)) { return; }
      if (!mirrorPoint.IsValid) { return; }
      if (!RhinoMath.IsValidDouble(factor)) { return; }

      IGH_GeometricGoo geo = geometry.DuplicateGeometry();

      Transform mirror = Transform.Identity;
      // The diagonal scales by −F about the origin, and the translation column then shifts things
      // so P maps to itself: −F·P + (1+F)·P = P. With P = (1,0,0), F = 2 and x = (3,0,0), the x
      // result is −6 + 3 = −3, which equals P − 2·(x − P).
      mirror.M00 = -factor;
      mirror.M11 = -factor;
      mirror.M22 = -factor;
      mirror.M33 = 1.0;

      mirror.M03 = (1.0 + factor) * mirrorPoint.X;
      mirror.M13 = (1.0 + factor) * mirrorPoint.Y;
      mirror.M23 = (1.0 + factor) * mirrorPoint.Z;

      geo = geo.Transform(mirror);

      DA.SetData(0, geo);
    }

    public override GH_Exposure Exposure
    { get { return GH_Exposure.hidden; } }

    public override Guid ComponentGuid
    { get { return new Guid("{7EE33EDE-4CE1-482c-AB1A-EB7F9151FBC5}"); } }

    protected override System.Drawing.Bitmap Icon
    { get { return XformComponents.Properties.Resources.CameraObscura_24x24; } }
  }

  public class Component_CameraObscura : GH_Component
  {
    #region Constructors

    public Component_CameraObscura()
      : base("照相暗盒", "CO", "相机暗箱(点镜像)变换。", "变换", "仿射")
    { }

    #endregion Constructors

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
      pManager.AddPointParameter("点", "P", "变形点", GH_ParamAccess.item, Point3d.Origin);
      pManager.AddNumberParameter("系数", "F", "缩放系数", GH_ParamAccess.item, 1.0);

      pManager[0].Optional = true;    // Optional
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "已镜像的几何体", GH_ParamAccess.item);
      pManager.AddTransformParameter("变换", "X", "变换数据", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      IGH_GeometricGoo geometry = null;
      // The return value is ignored, so a missing geometry input does not stop the solve; geometry
      // stays null and only the transform is produced.
      DA.GetData<IGH_GeometricGoo>(0, ref geometry);    // Geometry is optional

      Point3d mirrorPoint = Point3d.Unset;
      if (!DA.GetData(1, ref mirrorPoint)) { return; }
      if (!mirrorPoint.IsValid) { return; }

      double factor = double.NaN;
      if (!DA.GetData(2, ref factor)) { return; }
      if (!RhinoMath.IsValidDouble(factor)) { return; }

      // This is the same matrix as the hidden component. With F = −1 it gives x·1 + 0·P = x, which
      // is the identity.
      Transform mirror = Transform.Identity;
      mirror.M00 = -factor;
      mirror.M11 = -factor;
      mirror.M22 = -factor;
      mirror.M33 = 1.0;

      mirror.M03 = (1.0 + factor) * mirrorPoint.X;
      mirror.M13 = (1.0 + factor) * mirrorPoint.Y;
      mirror.M23 = (1.0 + factor) * mirrorPoint.Z;

      ITransform xform = new Grasshopper.Kernel.Types.Transforms.Generic(mirror);
      // Output 1 is set before the geometry check, so the transform is available even when no
      // geometry is connected.
      DA.SetData(1, xform);

      if (null == geometry) { return; } //If no geometry is specified, we are done.

      IGH_GeometricGoo geo = geometry.DuplicateGeometry();
      geo = geo.Transform(mirror);
      DA.SetData(0, geo);
    }

    public override GH_Exposure Exposure
    { get { return GH_Exposure.primary | GH_Exposure.obscure; } }

    public override Guid ComponentGuid
    { get { return new Guid("{407E35C6-7C40-4652-BD80-FDE1EB7EC034}"); } }

    protected override System.Drawing.Bitmap Icon
    { get { return XformComponents.Properties.Resources.CameraObscura_24x24; } }
  }
}
