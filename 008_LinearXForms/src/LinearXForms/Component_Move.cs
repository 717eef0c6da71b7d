/*
 * Translation components. Move shifts geometry by a vector and outputs the translation.
 * MoveOntoPlane finds the geometry's lowest point relative to a plane and slides it along the
 * plane normal so that point lands on the plane, with switches that leave geometry above or below
 * untouched. MoveAwayFrom translates geometry by a set distance along the line from the nearest
 * point of an emitter to the centre of the geometry's bounding box. When the move would be zero
 * the components pass the input through unchanged; otherwise they transform a duplicate.
 */
using System;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;
using ITransform = Grasshopper.Kernel.Types.Transforms.ITransform;

namespace LinearXForms
{
  #region Speaker

  //           _====_
  //
  // _[]_____/_o 0_o_\_
  // .       [__|      ;        \\   O oO o O  [ ]
  //        |  | O O O|                 ----------      [   +  ]
  //         \_/____O_/		  __      | _________ |        ||
  //          |  |__|__|	 [==]   touch|     |    ||      i_||_i
  //          |__|__|__|     '--'      '--------------'    [+][+]

  #endregion Speaker

  public class Component_Move_OBSOLETE : GH_Component
  {
    public Component_Move_OBSOLETE()
      : base("移动", "移动", "沿向量变换(移动)一个对象", "变换", "欧式几何")
    { }

    // THIS COMPONENT IS OBSOLETE!
    public override GH_Exposure Exposure
    { get { return GH_Exposure.hidden; } }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
      pManager.AddVectorParameter("变换", "T", "变换向量", GH_ParamAccess.item);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "已变换的几何体", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      IGH_GeometricGoo geometry = null;
      Vector3d motion = Vector3d.Unset;

      if (!DA.GetData<IGH_GeometricGoo>(0, ref geometry)) { return; }
      if (!DA.GetData(1, ref motion)) { return; }
      if (!motion.IsValid) { return; }
      // A zero vector skips duplication and passes the input goo itself through.
      if (motion.IsZero)
      {
        DA.SetData(0, geometry);
        return;
      }

      IGH_GeometricGoo geo = geometry.DuplicateGeometry();
      // The hidden component produces only the moved geometry, with no transform output.
      geo = geo.Transform(Transform.Translation(motion));
      DA.SetData(0, geo);
    }

    public override Guid ComponentGuid
    { get { return new Guid("{B40F28A2-BA30-4ac2-AFE5-A6ECE7F985FC}"); } }

    protected override System.Drawing.Bitmap Icon
    { get { return XformComponents.Properties.Resources.Move_24x24; } }
  }

  public class Component_Move : GH_Component, IGH_InitCodeAware
  {
    #region Constructors

    public Component_Move()
      : base(
        "移动",
        "移动",
        "沿向量变换(移动)一个对象",
        "变换", "欧式几何")
    { }

    #endregion Constructors

    #region IGH_InitCodeAware Members

    /// <summary>
    /// Init code typed when the component is placed is assigned to input 1, the motion vector, not
    /// to the geometry.
    /// </summary>
    void IGH_InitCodeAware.SetInitCode(string code)
    {
      // Set Translation X-Form as default

      AssignInitCodeToInputParameter(1, code);
    }

    #endregion IGH_InitCodeAware Members

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
      pManager.AddVectorParameter("运动", "T", "变换向量", GH_ParamAccess.item, new Vector3d(0, 0, 10));
      pManager[0].Optional = true;
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "已变换的几何体", GH_ParamAccess.item);
      pManager.AddTransformParameter("变换", "X", "变换数据", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      // Get data.
      IGH_GeometricGoo geometry = null;
      // The return value is ignored, so the transform is still produced when no geometry is
      // connected.
      DA.GetData<IGH_GeometricGoo>(0, ref geometry);    // Geometry is optional.

      Vector3d motion = Vector3d.Unset;
      if (!DA.GetData(1, ref motion)) { return; }
      if (!motion.IsValid) { return; }

      ITransform xform = new Grasshopper.Kernel.Types.Transforms.Translation(motion);
      DA.SetData(1, xform);   // Always set the xform.

      //If no geometry is specified, we are done.
      if (null == geometry) { return; }

      // This check runs only after the transform is output, so a zero vector still yields a
      // translation output while the geometry passes through without a duplicate.
      if (motion.IsZero)
      {
        DA.SetData(0, geometry);
        return;
      }

      IGH_GeometricGoo geo = geometry.DuplicateGeometry();
      geo = geo.Transform(xform.ToMatrix());
      DA.SetData(0, geo);
    }

    public override GH_Exposure Exposure
    { get { return GH_Exposure.primary; } }

    public override Guid ComponentGuid
    { get { return new Guid("{E9EB1DCF-92F6-4d4d-84AE-96222D60F56B}"); } }

    protected override System.Drawing.Bitmap Icon
    { get { return XformComponents.Properties.Resources.Move_24x24; } }
  }

  public class Component_MoveOntoPlane : GH_Component
  {
    #region Constructors

    public Component_MoveOntoPlane()
      : base("移动到平面", "MoveToPlane", "将对象变换(移动)到平面上。", "变换", "欧式几何")
    { }

    #endregion Constructors

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
      pManager.AddPlaneParameter("平面", "P", "目标平面", GH_ParamAccess.item, Plane.WorldXY);
      pManager.AddBooleanParameter("上面", "A", "在平面上方移动", GH_ParamAccess.item, true);
      pManager.AddBooleanParameter("下面", "B", "在平面下方移动", GH_ParamAccess.item, true);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "已变换的几何体", GH_ParamAccess.item);
      pManager.AddTransformParameter("变换", "X", "变换数据", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      //=========
      // GET DATA
      //=========

      IGH_GeometricGoo geometry = null;
      // Unlike Move, geometry is required here because the translation depends on its bounding
      // box.
      if (!DA.GetData(0, ref geometry)) { return; }
      if (null == geometry) { return; }

      Plane plane = Plane.Unset;
      if (!DA.GetData(1, ref plane)) { return; }
      if (!plane.IsValid) { return; }

      bool allowAboveZero = true;
      bool allowBelowZero = true;
      if (!DA.GetData(2, ref allowAboveZero)) { return; }
      if (!DA.GetData(3, ref allowBelowZero)) { return; }

      //==============
      // GET TRANSFORM
      //==============

      Transform toPlane = Transform.PlaneToPlane(plane, Plane.WorldXY);
      // PlaneToPlane maps the target plane onto world XY. The box computed in that frame therefore
      // has Min.Z equal to the height of the geometry's lowest point above the plane, negative
      // when that point is below it.
      BoundingBox bbox = geometry.GetBoundingBox(toPlane);

      // With A false, geometry whose lowest point lies above the plane stays where it is, and an
      // identity transform is output.
      if (!allowAboveZero)
      {
        if (bbox.Min.Z > 0)
        {
          DA.SetData(0, geometry);
          DA.SetData(1, new Grasshopper.Kernel.Types.Transforms.Identity());
          return;
        }
      }

      // With B false, any geometry with Min.Z < 0 stays unchanged. That includes geometry that
      // crosses the plane as well as geometry wholly below it.
      if (!allowBelowZero)
      {
        if (bbox.Min.Z < 0)
        {
          DA.SetData(0, geometry);
          DA.SetData(1, new Grasshopper.Kernel.Types.Transforms.Identity());
          return;
        }
      }

      // Moving against the plane normal by Min.Z brings the lowest point onto the plane. With the
      // world XY plane and geometry spanning z = 3 to 5, Min.Z = 3 and the move is (0,0,−3). With
      // a lowest point at z = −2, the move is (0,0,2).
      Vector3d move = -plane.ZAxis;
      move *= bbox.Min.Z;

      ITransform xForm = new Grasshopper.Kernel.Types.Transforms.Translation(move);

      //================
      // TRANSFORM & SET
      //================

      if (move.IsZero)
      {
        DA.SetData(0, geometry);
        DA.SetData(1, new Grasshopper.Kernel.Types.Transforms.Identity());
        return;
      }

      // The output transform is set only on this path; the earlier exits output a new identity
      // transform instead.
      IGH_GeometricGoo geo = geometry.DuplicateGeometry();
      geo = geo.Transform(xForm.ToMatrix());
      DA.SetData(0, geo);
      DA.SetData(1, xForm);
    }

    public override GH_Exposure Exposure
    { get { return GH_Exposure.primary | GH_Exposure.obscure; } }

    public override Guid ComponentGuid
    { get { return new Guid("{4FE87EF8-49E4-4605-9859-87940D62E1DE}"); } }

    protected override System.Drawing.Bitmap Icon
    { get { return XformComponents.Properties.Resources.MoveToPlane_24x24; } }
  }

  public partial class Component_MoveAwayFrom : GH_Component
  {
    #region Constructors

    public Component_MoveAwayFrom()
      : base("移离自", "MoveAway", "将对象进行离开另一个对象的变换(移动)", "变换", "欧式几何")
    { }

    #endregion Constructors

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "要移动的几何体", GH_ParamAccess.item);
      pManager.AddGeometryParameter("发射", "E", "所移离自的几何体", GH_ParamAccess.item);
      pManager.AddNumberParameter("距离", "D", "移动距离(负值移近)", GH_ParamAccess.item, 10.0);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "已变换的几何体", GH_ParamAccess.item);
      pManager.AddTransformParameter("变换", "X", "变换数据", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      // Get data.
      IGH_GeometricGoo geometry = null;
      if (!DA.GetData(0, ref geometry)) { return; }
      if (null == geometry) { return; }

      IGH_GeometricGoo geometry_p = null;
      if (!DA.GetData(1, ref geometry_p)) { return; }
      if (null == geometry_p) { return; }

      double distance = 0.0;
      if (!DA.GetData(2, ref distance)) { return; }
      // A zero distance outputs the input and a RhinoCommon identity Transform, not a Grasshopper
      // transform object.
      if (distance == 0.0)
      {
        DA.SetData(0, geometry);
        DA.SetData(1, Rhino.Geometry.Transform.Identity);
        return;
      }

      BoundingBox geometry_bbox = geometry.Boundingbox;

      // The move direction runs from the emitter's closest point to the centre of the geometry's
      // bounding box. FindRepelPoint chooses that point according to the emitter's type.
      Point3d point = geometry_bbox.Center;
      Point3d repelPoint = FindRepelPoint(geometry_p, point);

      Vector3d move = point - repelPoint;
      // If the centre coincides with the repel point, for example a point emitter placed at the
      // centre, there is no direction and the input is passed through.
      if (move.IsZero)
      {
        DA.SetData(0, geometry);
        DA.SetData(1, Rhino.Geometry.Transform.Translation(Vector3d.Zero));
        return;
      }

      // The direction is unitised and then scaled, so D is the exact move length and a negative D
      // moves toward the emitter. With centre (5,0,0), repel point (2,0,0) and D = 10, the move is
      // (10,0,0); with D = −1 it is (−1,0,0).
      move.Unitize();
      move *= distance;
      ITransform xform = new Grasshopper.Kernel.Types.Transforms.Translation(move);

      IGH_GeometricGoo geo = geometry.DuplicateGeometry();
      geo = geo.Transform(xform.ToMatrix());
      DA.SetData(0, geo);
      DA.SetData(1, xform);
    }

    public override GH_Exposure Exposure
    { get { return GH_Exposure.primary | GH_Exposure.obscure; } }

    public override Guid ComponentGuid
    { get { return new Guid("{DD9F597A-4DB0-42B1-9CB2-5607EC97DB09}"); } }

    protected override System.Drawing.Bitmap Icon
    { get { return XformComponents.Properties.Resources.MoveAwayFrom_24x24; } }
  }
}
