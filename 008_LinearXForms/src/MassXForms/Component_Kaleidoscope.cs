/*
 * Makes a kaleidoscope pattern. It divides the full turn around a plane's normal into equal
 * sectors. Even sectors hold a rotated copy, and odd sectors hold a rotated copy that is then
 * mirrored. The mirror plane passes through the plane origin, the rotated center of the geometry
 * and the plane's normal. The component outputs the copies and the combined transforms. When
 * geometry is missing, a point at plane coordinates (10,0,0) stands in, so the transforms are
 * still produced.
 */
using System;
using System.Collections.Generic;
using Grasshopper.Kernel;
using Rhino.Geometry;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Types.Transforms;

namespace MassXForms
{
  public class Component_Kaleidoscope : GH_Component
  {
    public Component_Kaleidoscope()
      : base("万花筒", "KScope", "给一个对象应用万花筒变换。", "变换", "阵列")
    {
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
      pManager.AddPlaneParameter("平面", "P", "万花筒平面", GH_ParamAccess.item, Plane.WorldXY);
      pManager.AddIntegerParameter("分段", "S", "万花筒分段数。", GH_ParamAccess.item, 10);

      pManager[0].Optional = true;
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "已镜像的几何体", GH_ParamAccess.list);
      pManager.AddTransformParameter("变换", "X", "变换数据", GH_ParamAccess.list);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      IGH_GeometricGoo geo = null;
      var geo_valid = DA.GetData<IGH_GeometricGoo>(0, ref geo);

      Plane plane = Plane.Unset;
      if (!DA.GetData(1, ref plane))
        return;

      if (!plane.IsValid)
        return;

      int sectors = 0;
      if (!DA.GetData(2, ref sectors))
        return;

      // A count of zero or less would divide the full turn by zero or by a negative number, so it
      // is rejected with an error.
      if (sectors <= 0)
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "分段数必须大于0");
        return;
      }

      var xforms = new List<GH_Transform>(sectors);
      var geos = new List<IGH_GeometricGoo>(sectors);

      if (geo == null)
        geo = new GH_Point(plane.PointAt(10, 0, 0));

      // A single sector needs no rotation or mirroring. The original goo is output unchanged,
      // without duplication, together with an identity transform.
      if (sectors == 1)
      {
        xforms.Add(new GH_Transform(new Identity()));
        geos.Add(geo);

        DA.SetDataList(0, geos);
        DA.SetDataList(1, xforms);
        return;
      }

      // For example, 6 sectors give a step of π/3, so sector i is rotated by i·π/3.
      double sector_size = Math.PI * 2 / sectors;
      var ctr = geo.Boundingbox.Center;
      // The geometry's bounding-box center is projected onto the plane. The mirror planes are then
      // built from in-plane directions.
      ctr = plane.ClosestPoint(ctr);

      for (int i = 0; i < sectors; i++)
      {
        var rotation = Rhino.Geometry.Transform.Rotation(i * sector_size, plane.ZAxis, plane.Origin);
        var mirror = Rhino.Geometry.Transform.Identity;
        // On odd sectors, the projected center is rotated and the line from the plane origin to it
        // defines the mirror plane, together with the normal. The copy is reflected across its own
        // sector line, so neighbouring copies become mirror images.
        if (i % 2 == 1)
        {
          var pt = ctr;
          pt.Transform(rotation);
          var vec = pt - plane.Origin;
          mirror = Rhino.Geometry.Transform.Mirror(new Plane(plane.Origin, vec, plane.ZAxis));
        }

        // In Rhino's matrix product the right factor acts first, so the rotation is applied first
        // and the mirror after it. On even sectors the mirror is the identity.
        var xform = mirror * rotation;

        xforms.Add(new GH_Transform(xform));

        var dup = geo.DuplicateGeometry();
        dup = dup.Transform(xform);
        geos.Add(dup);
      }

      DA.SetDataList(0, geos);
      DA.SetDataList(1, xforms);
    }

    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.secondary | GH_Exposure.obscure; }
    }

    public override Guid ComponentGuid
    {
      get { return new Guid("{B90EAA92-6E38-4054-A915-AFCF486224B3}"); }
    }

    protected override System.Drawing.Bitmap Icon
    {
      get
      {
        return XformComponents.Properties.Resources.Kaleidoscope_24x24;
      }
    }
  }
}
