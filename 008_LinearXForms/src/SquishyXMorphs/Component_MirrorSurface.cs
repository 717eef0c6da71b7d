/*
 * Reflects a geometry item across a freeform surface. SolveInstance duplicates the input, builds a
 * SurfaceMirrorSpaceMorph from the Brep and the framing flag, and morphs the copy. For each point,
 * the morph finds the closest point on the Brep. With framing on it reflects through the local
 * tangent plane there; with framing off it reflects through the closest point itself. A failed
 * lookup at any step returns the point unmoved.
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
  /// Component Mirror Surface.
  /// <para>Mirrors geometry over a freeform surface.</para>
  /// </summary>
  public class Component_MirrorSurface : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the Component_MirrorSurface class.
    /// </summary>
    public Component_MirrorSurface()
      : base("曲面镜像", "Mirror", "在自由变形曲面上镜像几何体。", "变换", "变形") { }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "要镜像的几何体", GH_ParamAccess.item);
      pManager.AddSurfaceParameter("曲面", "S", "镜像曲面", GH_ParamAccess.item);
      pManager.AddBooleanParameter("框架", "F", "镜像框架(若true，镜像行为扩展到曲面边外)", GH_ParamAccess.item, true);
    }
    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "已镜像的几何体", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      IGH_GeometricGoo geometry_goo = null;
      Brep mirror_brep = null;
      bool framing = true;

      // collect data
      if (!DA.GetData(0, ref geometry_goo)) { return; }
      if (!DA.GetData(1, ref mirror_brep)) { return; }
      if (!DA.GetData(2, ref framing)) { return; }

      // duplicate iput
      IGH_GeometricGoo duplicate = geometry_goo.DuplicateGeometry();

      // evaluate mirror
      SurfaceMirrorSpaceMorph morph = new SurfaceMirrorSpaceMorph(mirror_brep, framing);
      // Unlike the box morph, no Tolerance is assigned here, so the morph keeps the tolerance it
      // was created with.
      morph.PreserveStructure = false;
      morph.QuickPreview = false;

      // mirror
      duplicate = duplicate.Morph(morph);

      // output
      DA.SetData(0, duplicate);
    }

    public override GH_Exposure Exposure
    { get { return GH_Exposure.secondary | GH_Exposure.obscure; } }
    public override Guid ComponentGuid
    { get { return new Guid("{6CE1AA3C-626B-4db7-8B5B-BF74C78F8C5E}"); } }

    protected override System.Drawing.Bitmap Icon
    { get { return XformComponents.Properties.Resources.SurfaceMirror_24x24; } }

    #region morphs
    /// <summary>
    /// Mirrors objects on a surface.
    /// </summary>
    public class SurfaceMirrorSpaceMorph : SpaceMorph
    {
      /// <summary>
      /// m_mirror is searched for closest points. m_surface is an untrimmed copy of face 0, used
      /// for evaluating frames. m_frame selects between the two reflection modes.
      /// </summary>
      protected Brep m_mirror;
      protected Surface m_surface;
      protected bool m_frame;

      public SurfaceMirrorSpaceMorph(Brep mirror, bool frame)
        : base()
      {
        if (mirror == null) { throw new ArgumentNullException("作为镜像的物件不能是一个空值参考"); }

        this.m_mirror = mirror;
        m_surface = m_mirror.Faces[0].DuplicateSurface();
        m_frame = frame;
      }

      public override Point3d MorphPoint(Point3d point)
      {
        // closest point
        ComponentIndex component_index;
        Point3d closest_point;
        Vector3d normal;
        double u, v;
        // Passing double.MaxValue as the maximum distance lets a point at any distance find a
        // closest point. If the search fails, the point is returned unmoved.
        if (!m_mirror.ClosestPoint(point, out closest_point, out component_index, out u, out v, double.MaxValue, out normal))
          return point;

        // When the closest point lies on an edge or vertex rather than a face, the returned u and
        // v are not face parameters, so they are recomputed on m_surface. Framing off instead
        // reflects through closest_point: (0,0,5) with closest point (0,0,1) goes to (0,0,-3).
        // Points beyond an edge have an edge point as their closest point, so the two modes differ
        // most there.
        if (m_frame)
        {
          // get surface if required
          if (component_index.ComponentIndexType != ComponentIndexType.BrepFace &&
            !m_surface.ClosestPoint(closest_point, out u, out v))
            return point;

          // get plane
          Plane plane;
          // FrameAt yields a plane at (u,v) whose Z axis is the surface normal there.
          if (!m_surface.FrameAt(u, v, out plane))
            return point;

          // remap to ortho plane space
          Point3d remapped;
          // In that plane's coordinates, Z is the point's signed height above the tangent plane.
          // The negation that follows flips the point to the other side: a point 3 units above
          // lands 3 units below, at the same X and Y.
          if (!plane.RemapToPlaneSpace(point, out remapped))
            return point;

          // invert z
          remapped.Z *= -1;

          // remap to world
          return plane.PointAt(remapped.X, remapped.Y, remapped.Z);
        }
        else
        {
          // project
          return closest_point + (closest_point - point);
        }
      }
    }
    #endregion
  }
}
