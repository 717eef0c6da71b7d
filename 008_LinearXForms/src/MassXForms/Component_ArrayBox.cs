/*
 * Copies an optional geometry across a 3D grid of translations and outputs the moved copies and
 * the translations as two lists in the same order. SolveInstance rejects an invalid box or a zero
 * count on any axis. It then takes the box's three edge vectors from its corners, reverses a
 * vector whose count is negative, and builds every translation in nested loops. X changes fastest
 * and Z slowest. Without geometry, the transform list is still full and the geometry list holds
 * nulls at the same indices.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;

using Rhino.Geometry;


namespace MassXForms
{
    public class Component_ArrayBox : GH_Component
{
    public Component_ArrayBox () : base ("方盒阵列", "ArrBox", "创建一个几何体的方盒阵列。", "变换", "阵列") {}

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
        pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
        pManager.AddBoxParameter(
            "单元", "C", "3D方盒阵列单元", GH_ParamAccess.item, new Box(Plane.WorldXY, new Interval(0, 10), new Interval(0, 5), new Interval(0, 2)));
        pManager.AddIntegerParameter("X总数", "X", "阵列x方向上元素数。", GH_ParamAccess.item, 4);
        pManager.AddIntegerParameter("Y总数", "Y", "阵列Y方向上元素数。", GH_ParamAccess.item, 3);
        pManager.AddIntegerParameter("Z总数", "Z", "阵列Z方向上元素数。", GH_ParamAccess.item, 2);

        // With no geometry connected, the component still outputs the grid of transforms.
        pManager[0].Optional = true;
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
        pManager.AddGeometryParameter("几何体", "G", "已阵列的几何体", GH_ParamAccess.list);
        pManager.AddTransformParameter("变换", "X", "变换数据", GH_ParamAccess.list);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
        IGH_GeometricGoo geometry = null;
        DA.GetData(0, ref geometry);

        Box box = Box.Unset;
        if (!DA.GetData(1, ref box)) return;
        if (!box.IsValid) return;

        int i = 0;
        int j = 0;
        int k = 0;
        if (!DA.GetData(2, ref i)) return;
        if (!DA.GetData(3, ref j)) return;
        if (!DA.GetData(4, ref k)) return;

        // A zero count on any axis gives an empty grid, so the method returns before setting
        // either output.
        if (i == 0 || j == 0 || k == 0) return;

        var transforms = new List<GH_Transform>();
        var geometries = new List<IGH_GeometricGoo>();

        // Corners 0, 1, 3 and 4 bound the edges along the box plane's X, Y and Z axes; the default
        // 10×5×2 box gives side_i (10,0,0), side_j (0,5,0) and side_k (0,0,2).
        var corners = box.GetCorners();

        var side_i = corners[1] - corners[0];
        var side_j = corners[3] - corners[0];
        var side_k = corners[4] - corners[0];

        // A negative count runs the array backwards along that edge: i = -3 reverses side_i to
        // (-10,0,0) and places copies at X 0, -10 and -20.
        if (i < 0)
        {
            side_i.Reverse();
            i = -i;
        }

        if (j < 0)
        {
            side_j.Reverse();
            j = -j;
        }

        if (k < 0)
        {
            side_k.Reverse();
            k = -k;
        }

        // The output index is icount + i*(jcount + j*kcount); with the defaults 4×3×2 there are 24
        // items, and the last one (3,2,1) sits at index 23 with translation (30,10,2).
        for (int kcount = 0; kcount < k; kcount++)
        {
            for (int jcount = 0; jcount < j; jcount++)
            {
                for (int icount = 0; icount < i; icount++)
                {
                    var move = new Grasshopper.Kernel.Types.Transforms.Translation(((kcount * side_k) + (jcount * side_j) + (icount * side_i)));
                    transforms.Add(new GH_Transform(move));

                    if (geometry != null)
                    {
                        // Transforming a duplicate leaves the input goo untouched; the goo that
                        // Transform returns is the one stored.
                        IGH_GeometricGoo duplicate = geometry.DuplicateGeometry();
                        duplicate = duplicate.Transform(move.ToMatrix());
                        geometries.Add(duplicate);
                    }
                    else
                        geometries.Add(null);
                }
            }
        }

        DA.SetDataList(0, geometries);
        DA.SetDataList(1, transforms);
    }

    public override GH_Exposure Exposure => GH_Exposure.primary | GH_Exposure.obscure;
    public override Guid ComponentGuid => new Guid("{9F6F954C-BA7B-4428-BF1E-1768CDFF666C}");

    protected override System.Drawing.Bitmap Icon => XformComponents.Properties.Resources.BoxArray_24x24;
}

}
