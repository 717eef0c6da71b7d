/*
 * Wraps a Grasshopper component that applies one transform to one geometry item. It reads the
 * geometry and the transform, transforms a duplicate of the geometry by the transform's matrix,
 * and outputs that duplicate. If either input is missing it outputs nothing.
 */
using System;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;

namespace LinearXForms
{
  public class Component_ApplyTransform : GH_Component
  {
    public Component_ApplyTransform()
      : base("变换", "变换", "变换一个对象", "变换", "实用")
    {
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
      pManager.AddTransformParameter("变换", "T", "变换", GH_ParamAccess.item);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "已变换的几何体", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      IGH_GeometricGoo geo = null;
      if (!DA.GetData(0, ref geo))
        return;

      GH_Transform xform = null;
      if (!DA.GetData(1, ref xform))
        return;

      // The geometry is duplicated before it is transformed so the input goo stays unchanged.
      // Transform can return a different goo instance, so its return value replaces dup rather
      // than being discarded.
      IGH_GeometricGoo dup = geo.DuplicateGeometry();
      dup = dup.Transform(xform.Value);

      DA.SetData(0, dup);
    }

    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.secondary; }
    }

    public override Guid ComponentGuid
    {
      get { return new Guid("{610E689B-5ADC-47b3-AF8F-E3A32B7EA341}"); }
    }

    protected override System.Drawing.Bitmap Icon
    {
      get
      {
        return XformComponents.Properties.Resources.ApplyTransform_24x24;
      }
    }
  }
}
