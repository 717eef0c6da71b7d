/*
 * Copies an optional geometry over a 2D grid of translations taken from a rectangle's two edges,
 * and outputs the copies and their transforms as two lists in the same order. SolveInstance
 * rejects an invalid rectangle or a zero count. A negative count reverses the matching edge, and
 * the two nested loops vary X fastest.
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
    public class Component_ArrayRectangular : GH_Component
{
    public Component_ArrayRectangular () : base ("矩形阵列", "ArrRec", "创建一个几何体的矩形阵列。", "变换", "阵列") {}

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
        pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
        pManager.AddRectangleParameter(
            "单元", "C", "矩形阵列单元", GH_ParamAccess.item, new Rectangle3d(Plane.WorldXY, 10, 5));
        pManager.AddIntegerParameter("X总数", "X", "阵列x方向上元素数。", GH_ParamAccess.item, 6);
        pManager.AddIntegerParameter("Y总数", "Y", "阵列Y方向上元素数。", GH_ParamAccess.item, 3);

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

        Rectangle3d rectangle = Rectangle3d.Unset;
        if (!DA.GetData(1, ref rectangle)) return;
        if (!rectangle.IsValid) return;

        int i = 0;
        if (!DA.GetData(2, ref i)) return;

        int j = 0;
        if (!DA.GetData(3, ref j)) return;

        // A zero count in either direction gives an empty grid, so the method returns without
        // output.
        if (i == 0 || j == 0) return;

        var transforms = new List<GH_Transform>();
        var geometries = new List<IGH_GeometricGoo>();

        // Corners 1 and 3 are the rectangle's neighbours of corner 0 along its plane's X and Y;
        // the default 10×5 rectangle gives side_i (10,0,0) and side_j (0,5,0).
        var side_i = rectangle.Corner(1) - rectangle.Corner(0);
        var side_j = rectangle.Corner(3) - rectangle.Corner(0);

        // A negative count mirrors the direction: j = -3 turns side_j into (0,-5,0) and puts the
        // rows at Y 0, -5 and -10.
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

        // The output index is icount + i*jcount; with the defaults 6×3 that is 18 items, ending
        // with translation (50,10,0) at index 17.
        for (int jcount = 0; jcount < j; jcount++)
        {
            for (int icount = 0; icount < i; icount++)
            {
                var move = new Grasshopper.Kernel.Types.Transforms.Translation(((jcount * side_j) + (icount * side_i)));
                transforms.Add(new GH_Transform(move));

                if (geometry != null)
                {
                    // The copy is transformed so that the input goo stays unchanged.
                    IGH_GeometricGoo duplicate = geometry.DuplicateGeometry();
                    duplicate = duplicate.Transform(move.ToMatrix());
                    geometries.Add(duplicate);
                }
                else
                    geometries.Add(null);
            }
        }

        DA.SetDataList(0, geometries);
        DA.SetDataList(1, transforms);
    }

    public override GH_Exposure Exposure => GH_Exposure.primary;
    public override Guid ComponentGuid => new Guid("{E521F7C8-92F4-481C-888B-EEA109E3D6E9}");

    protected override System.Drawing.Bitmap Icon => XformComponents.Properties.Resources.RectangularArray_24x24;
}

}
