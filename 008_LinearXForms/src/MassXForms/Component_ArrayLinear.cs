/*
 * Builds a linear array by translating copies of a geometry item by whole multiples of a direction
 * vector. It outputs the list of copies and the list of matching translations. When no geometry is
 * given, the transform list is still produced and the geometry list holds nulls at the same
 * positions.
 */
using System;
using System.Collections.Generic;
using Grasshopper.Kernel;
using Rhino.Geometry;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Types.Transforms;

namespace MassXForms
{
  public class Component_ArrayLinear : GH_Component
  {
    public Component_ArrayLinear()
      : base("线性阵列", "ArrLinear", "创建一个几何体的线性阵列。", "变换", "阵列")
    {
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
      pManager.AddVectorParameter("方向", "D", "线性阵列的方向和间隔", GH_ParamAccess.item, Vector3d.XAxis * 10);
      pManager.AddIntegerParameter("总数", "N", "阵列内元素数", GH_ParamAccess.item, 10);

      // Without geometry, the component still outputs the translations, which can then be applied
      // elsewhere.
      pManager[0].Optional = true;
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "已阵列的几何体", GH_ParamAccess.list);
      pManager.AddTransformParameter("变换", "X", "变换数据", GH_ParamAccess.list);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      IGH_GeometricGoo geo = null;
      var geo_valid = DA.GetData<IGH_GeometricGoo>(0, ref geo);

      Vector3d direction = Vector3d.Unset;
      if (!DA.GetData(1, ref direction))
        return;

      if (!direction.IsValid)
        return;

      int quantity = 0;
      if (!DA.GetData(2, ref quantity))
        return;

      var xforms = new List<GH_Transform>(quantity);
      var geos = new List<IGH_GeometricGoo>(quantity);

      // Element i is offset by direction * i, so the first element sits at zero offset. For
      // example, direction (10,0,0) with N=3 gives offsets 0, 10 and 20 along X.
      for (int i = 0; i < quantity; i++)
      {
        var xform = new Grasshopper.Kernel.Types.Transforms.Translation(direction * i);
        xforms.Add(new GH_Transform(xform));

        if (geo != null)
        {
          var dup = geo.DuplicateGeometry();
          dup = dup.Transform(xform.ToMatrix());
          geos.Add(dup);
        }
        else
        {
          // A null entry is added so the geometry list stays index-aligned with the transform
          // list.
          geos.Add(null);
        }
      }

      DA.SetDataList(0, geos);
      DA.SetDataList(1, xforms);
    }

    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.primary; }
    }

    public override Guid ComponentGuid
    {
      get { return new Guid("{E87DB220-A0A0-4D67-A405-F97FD14B2D7A}"); }
    }

    protected override System.Drawing.Bitmap Icon
    {
      get
      {
        return XformComponents.Properties.Resources.LinearArray_24x24;
      }
    }
  }
}
