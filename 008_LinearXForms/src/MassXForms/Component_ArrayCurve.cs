/*
 * Places copies of an optional geometry along a curve. Each copy is oriented from the curve's
 * first perpendicular frame to the frame at one of N divisions of equal length. It outputs the
 * orientation transforms and the copies as two lists in the same order. A count of one skips
 * division and outputs a single identity transform.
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
    public class Component_ArrayCurve : GH_Component
{
    public Component_ArrayCurve () : base ("曲线阵列", "ArrCurve", "沿曲线创建一个几何体的阵列。", "变换", "阵列") {}

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
        pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
        pManager.AddCurveParameter("曲线", "C", "阵列轨道曲线", GH_ParamAccess.item);
        pManager.AddIntegerParameter("总数", "N", "此阵列中元素数", GH_ParamAccess.item, 10);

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

        Curve curve = null;
        if (!DA.GetData(1, ref curve)) return;
        if (curve == null) return;

        int num = 0;
        if (!DA.GetData(2, ref num)) return;
        // A zero count gives no output.
        if (num == 0) return;

        var transforms = new List<GH_Transform>();
        var geometries = new List<IGH_GeometricGoo>();

        // With one element there is nothing to divide, so the input geometry passes through as is,
        // even when it is null.
        if (num == 1)
        {
            transforms.Add(new GH_Transform(new Grasshopper.Kernel.Types.Transforms.Identity()));
            geometries.Add(geometry);

            DA.SetDataList(0, geometries);
            DA.SetDataList(1, transforms);
            return;
        }

        // With its ends included, DivideByCount gives segments+1 parameters on an open curve but
        // only `segments` on a closed one, where the end meets the start. Open with N=10 therefore
        // divides into 9 segments and gives 10 points, and closed with N=10 also gives 10 points.
        if (!curve.IsClosed)
            num--;

        var parameters = curve.DivideByCount(num, true);
        var frames = curve.GetPerpendicularFrames(parameters);

        for (int n = 0; n < frames.Length; n++)
        {
            // Every transform maps from frames[0], so element 0 is effectively identity and the
            // base geometry is treated as sitting at the curve's start frame.
            var start = frames[0];
            var plane = frames[n];

            var m = new Grasshopper.Kernel.Types.Transforms.Orientation(start, plane);

            transforms.Add(new GH_Transform(m));
            if (geometry != null)
            {
                IGH_GeometricGoo duplicate = geometry.DuplicateGeometry();
                duplicate = duplicate.Transform(m.ToMatrix());
                geometries.Add(duplicate);
            }
            else
                geometries.Add(null);
        }

        DA.SetDataList(0, geometries);
        DA.SetDataList(1, transforms);
    }

    public override GH_Exposure Exposure => GH_Exposure.primary;
    public override Guid ComponentGuid => new Guid("{C6F23658-617F-4AC8-916D-D0D9E7241B25}");

    protected override System.Drawing.Bitmap Icon => XformComponents.Properties.Resources.CurveArray_24x24;
}

}
