/*
 * Builds a polar array by rotating copies of a geometry item about the normal of a plane through
 * the plane's origin. The sweep angle is split into equal steps. BeforeSolveInstance records
 * whether the sweep input is in degrees, and SolveInstance converts it when needed. The component
 * outputs the copies and the matching rotations, with null geometry entries when no geometry was
 * supplied.
 */
using System;
using System.Collections.Generic;
using Grasshopper.Kernel;
using Rhino.Geometry;
using Rhino;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Types.Transforms;

namespace MassXForms
{
  public class Component_ArrayPolar : GH_Component
  {
    /// <summary>
    /// Set by BeforeSolveInstance from the sweep angle parameter, which is input 3. SolveInstance
    /// reads it.
    /// </summary>
    bool m_degrees;

    public Component_ArrayPolar()
      : base("极坐标阵列", "ArrPolar", "创建一个几何体的极坐标阵列。", "变换", "阵列")
    {
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
      pManager.AddPlaneParameter("平面", "P", "极坐标阵列平面", GH_ParamAccess.item, Plane.WorldXY);
      pManager.AddIntegerParameter("总数", "N", "阵列内元素数", GH_ParamAccess.item, 10);
      pManager.AddAngleParameter("角度", "A", "扫掠角度(弧度)(逆时针方向，从平面x轴开始)", GH_ParamAccess.item, Math.PI * 2);

      pManager[0].Optional = true;
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "已阵列的几何体", GH_ParamAccess.list);
      pManager.AddTransformParameter("变换", "X", "变换数据", GH_ParamAccess.list);
    }

    protected override void BeforeSolveInstance()
    {
      // Index 3 is the sweep angle parameter, not the count at index 2.
      var param = Params.Input[3] as Grasshopper.Kernel.Parameters.Param_Number;
      m_degrees = param.UseDegrees;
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

      int quantity = 0;
      if (!DA.GetData(2, ref quantity))
        return;

      double sweep = 0;
      if (!DA.GetData(3, ref sweep))
        return;

      if (m_degrees)
        sweep = RhinoMath.ToRadians(sweep);

      var xforms = new List<GH_Transform>(quantity);
      var geos = new List<IGH_GeometricGoo>(quantity);

      for (int i = 0; i < quantity; i++)
      {
        // The step is i / quantity of the sweep, so the last element falls one step short of the
        // full sweep. With N=4 and a sweep of 2π, the angles are 0, π/2, π and 3π/2, so no copy
        // lands on top of the first.
        var factor = (double)i / (double)quantity;
        factor *= sweep;

        // The rotation is about the plane's Z axis through its origin. Positive angles therefore
        // turn from the plane's x axis toward its y axis.
        var xform = new Grasshopper.Kernel.Types.Transforms.Rotation(plane.Origin, plane.ZAxis, factor);
        xforms.Add(new GH_Transform(xform));

        if (geo != null)
        {
          var dup = geo.DuplicateGeometry();
          dup = dup.Transform(xform.ToMatrix());
          geos.Add(dup);
        }
        else
        {
          // The null keeps the geometry list index-aligned with the transform list.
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
      get { return new Guid("{FCA5AD7E-ECAC-401D-A357-EDDA0A251CBC}"); }
    }

    protected override System.Drawing.Bitmap Icon
    {
      get
      {
        return XformComponents.Properties.Resources.PolarArray_24x24;
      }
    }
  }
}
