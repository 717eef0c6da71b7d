/*
 * Maps geometry from a reference box into a surface's UVW space, turning a position in the box
 * into surface parameters plus an offset along the normal. SolveInstance validates the box, the
 * three intervals and the surface. It then builds a SurfaceUVWSpaceMorph on the Brep's first face
 * and morphs a duplicate of the input. The morph first projects each point onto the box's three
 * edges to get fractions, and remaps those fractions into the U, V and W intervals. It then
 * evaluates the surface at (u,v) and moves along the normal by w.
 */
using System;

using Rhino.Geometry;
using Rhino.Collections;

using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

namespace SquishyXMorphs
{
  /// <summary>
  /// Component Morph To Surface Space.
  /// <para>Morphs the geometry onto the u, v, w coordinates in the surface space.</para>
  /// </summary>
  public class Component_MorphToSurfaceSpace : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the Component_MorphToSurfaceSpace class.
    /// </summary>
    public Component_MorphToSurfaceSpace()
      : base("曲面变形", "SrfMorph", "将几何体变形到曲面UVW坐标上", "变换", "变形") { }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "要畸变的几何体", GH_ParamAccess.item);
      pManager.AddBoxParameter("引用", "R", "所映射自之参考方盒", GH_ParamAccess.item);
      pManager.AddSurfaceParameter("曲面", "S", "所映射至其上之曲面", GH_ParamAccess.item);
      // U and V are ranges in surface parameter space. W is a range of offsets along the surface
      // normal.
      pManager.AddIntervalParameter("U区间", "U", "曲面空间U尺度", GH_ParamAccess.item);
      pManager.AddIntervalParameter("V区间", "V", "曲面空间V尺度", GH_ParamAccess.item);
      pManager.AddIntervalParameter("W区间", "W", "曲面空间W尺度", GH_ParamAccess.item);
    }
    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "已畸变的几何体", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      IGH_GeometricGoo geometry_goo = null;
      Box reference_box = Box.Unset;
      Brep surface_brep = null;
      Interval u = Interval.Unset;
      Interval v = Interval.Unset;
      Interval w = Interval.Unset;

      // collect data
      if (!DA.GetData(0, ref geometry_goo)) { return; }
      if (!DA.GetData(1, ref reference_box)) { return; }
      if (!DA.GetData(2, ref surface_brep)) { return; }
      if (!DA.GetData(3, ref u)) { return; }
      if (!DA.GetData(4, ref v)) { return; }
      if (!DA.GetData(5, ref w)) { return; }

      // validate data
      if (!reference_box.IsValid) { return; }
      if (!u.IsValid) { return; }
      if (!v.IsValid) { return; }
      if (!w.IsValid) { return; }
      // A singleton interval (T0 == T1) would send every point to one parameter or one offset,
      // flattening that direction, so it is reported as an error.
      if (u.IsSingleton) 
      {
        this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "曲面空间U尺度不能为0");
        return; 
      }
      if (v.IsSingleton) 
      {
        this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "曲面空间V尺度不能为0");
        return; 
      }
      if (w.IsSingleton)
      {
        this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "曲面空间W尺度不能为0");
        return;
      }
      // Only an exactly zero volume is caught here; a very thin box with nonzero volume passes.
      if (reference_box.Volume == 0)
      {
        this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "参考空间的体积不能为0");
        return;
      }

      // evaluate
      SurfaceUVWSpaceMorph morph = new SurfaceUVWSpaceMorph(surface_brep.Faces[0], reference_box, u, v, w);
      morph.PreserveStructure = false;
      morph.QuickPreview = false;

      // transform
      IGH_GeometricGoo duplicate = geometry_goo.DuplicateGeometry();
      duplicate = duplicate.Morph(morph);

      // output
      DA.SetData(0, duplicate);
    }

    public override GH_Exposure Exposure
    { get { return GH_Exposure.secondary | GH_Exposure.obscure; } }
    public override Guid ComponentGuid
    { get { return new Guid("{5889B68F-FD88-4032-860F-869FB69654DD}"); } }

    protected override System.Drawing.Bitmap Icon
    { get { return XformComponents.Properties.Resources.SurfacUVMorph_24x24; } }

    #region morphs
    /// <summary>
    /// SurfaceUVWSpaceMorph performs a morph from a reference box 
    /// to the u v w space of a supplied surface.  Points are morphed accordingly, 
    /// from the reference box into the surface's uvw space space.
    /// </summary>
    public class SurfaceUVWSpaceMorph : SpaceMorph
    {
      /// <summary>
      /// m_x, m_y and m_z are edge lines from the reference's (0,0,0) corner, built the same way as
      /// in the box morph. m_u, m_v and m_w are the target intervals.
      /// </summary>
      protected Line m_x, m_y, m_z;
      protected Surface m_srf;
      protected Interval m_u, m_v, m_w;

      /// <summary>
      /// No argument checks are made here. The box and intervals are validated in SolveInstance
      /// before construction.
      /// </summary>
      public SurfaceUVWSpaceMorph(Surface surface, Box reference, Interval u, Interval v, Interval w)
        : base()
      {
        this.m_x = new Line(reference.PointAt(0, 0, 0), reference.PointAt(1, 0, 0));
        this.m_y = new Line(reference.PointAt(0, 0, 0), reference.PointAt(0, 1, 0));
        this.m_z = new Line(reference.PointAt(0, 0, 0), reference.PointAt(0, 0, 1));
        this.m_srf = surface;
        this.m_u = u;
        this.m_v = v;
        this.m_w = w;
      }

      public override Point3d MorphPoint(Point3d point)
      {
        // evaluation coordinates
        double u, v, w;

        // plane
        Point3d surf_u;
        Vector3d surf_w;

        // get reference parameters
        u = m_x.ClosestParameter(point);
        v = m_y.ClosestParameter(point);
        w = m_z.ClosestParameter(point);

        // remap parameters
        u = m_u.ParameterAt(u);
        v = m_v.ParameterAt(v);
        w = m_w.ParameterAt(w);

        // interpolate over the surface
        surf_u = m_srf.PointAt(u, v);
        surf_w = m_srf.NormalAt(u, v);

        // extrude
        return surf_u + (surf_w * w);
      }
    }
    #endregion
  }
}
