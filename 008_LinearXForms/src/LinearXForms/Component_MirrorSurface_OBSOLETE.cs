/*
 * Reflects a point in a surface, received as a brep, and reports how far the reflected point lies
 * from the original. With the frame input true, the point is mirrored across the tangent plane of
 * the first face's underlying surface at the closest point. With it false, the point is reflected
 * through the closest point c itself, giving p' = 2c − p. The two results agree whenever p − c
 * lies along the surface normal, and they differ when the closest point falls on a brep edge.
 */
using System;
using Grasshopper.Kernel;
using Rhino.Geometry;

namespace LinearXForms
{
  #region Speaker

  //       _______
  //
  //       O  o  O   ///
  //      <=======> o0O   |`-------___
  //       HH   HH       /Y           `--__
  //   ___ LI___ LI_a_a_(_|____________b__d||
  //  <_____________>  ~(  )               ||
  //   'OO'     'OO'    'OO'              0_||_0

  #endregion Speaker

  public class Component_MirrorSurface_OBSOLETE : GH_Component
  {
    // THIS COMPONENT IS OBSOLETE!

    public Component_MirrorSurface_OBSOLETE()
      : base("曲面镜像", "Mirror", "镜像曲面上的点。", "变换", "变形")
    { }

    public override GH_Exposure Exposure
    { get { return GH_Exposure.hidden; } }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddPointParameter("点", "P", "要镜像的点", GH_ParamAccess.item);
      pManager.AddSurfaceParameter("曲面", "S", "镜像曲面", GH_ParamAccess.item);
      pManager.AddBooleanParameter("框架", "F", "镜像框架(若true，镜像行为扩展到曲面边外)", GH_ParamAccess.item, true);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddPointParameter("点", "P", "已镜像的点", GH_ParamAccess.item);
      pManager.AddNumberParameter("距离", "D", "镜像距离", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Point3d testPoint = Point3d.Unset;
      Brep face = null;
      bool outside = true;

      if (!DA.GetData(0, ref testPoint)) { return; }
      if (!DA.GetData(1, ref face)) { return; }
      if (!DA.GetData(2, ref outside)) { return; }
      if (!testPoint.IsValid) { return; }
      if (!face.IsValid) { return; }

      // This is the closest point on the whole brep, and it may lie on an edge rather than inside
      // a face.
      Point3d closestPoint = face.ClosestPoint(testPoint);
      if (!closestPoint.IsValid)
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Brep最相近点操作失败");
        return;
      }

      if (outside)
      {
        // Only face 0's untrimmed surface is used, so the tangent frame is evaluated on the
        // underlying surface at the parameters nearest the brep point.
        Surface mirrorSrf = face.Faces[0].DuplicateSurface();

        double u, v;
        if (!mirrorSrf.ClosestPoint(closestPoint, out u, out v))
        {
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "曲面最相近点操作失败");
          return;
        }

        Plane tangentPlane;
        mirrorSrf.FrameAt(u, v, out tangentPlane);

        Transform mirror = Transform.Mirror(tangentPlane);
        Point3d p = testPoint;
        p.Transform(mirror);

        DA.SetData(0, p);
        DA.SetData(1, testPoint.DistanceTo(p));
      }
      else
      {
        // This is a point reflection: with c = (0,0,0) and p = (0,0,3), p' = (0,0,−3) and the
        // distance output is 6.
        Point3d p = closestPoint + (closestPoint - testPoint);

        DA.SetData(0, p);
        DA.SetData(1, testPoint.DistanceTo(p));
      }
    }

    public override Guid ComponentGuid
    { get { return new Guid("{3431F5C6-7578-4d26-A2B6-DFC064A9C65E}"); } }

    protected override System.Drawing.Bitmap Icon
    { get { return XformComponents.Properties.Resources.SurfaceMirror_24x24; } }
  }
}
