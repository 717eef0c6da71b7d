/*
 * Maps geometry from one plane onto another. SolveInstance reads optional geometry and two planes,
 * then builds an Orientation from the source to the target plane. It outputs that transform on X
 * first, and only then, if geometry was supplied, outputs a transformed duplicate on G. When the
 * two planes are equal it skips building the Orientation: it passes the input geometry through and
 * outputs the identity transform.
 */
using System;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types.Transforms;
using Rhino.Geometry;

namespace LinearXForms
{
    public class Component_Orient : GH_Component
    {
        public Component_Orient()
          : base("定位", "Orient",
              "定位一个对象。定位有时被称为“更改基准变换”。它允许将几何体从一个坐标系重新映射到另一个坐标系。",
              "变换", "欧式几何")
        {
        }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
            pManager.AddPlaneParameter("来源", "A", "初始平面", GH_ParamAccess.item, Plane.WorldXY);
            pManager.AddPlaneParameter("目标", "B", "最终平面", GH_ParamAccess.item, Plane.WorldXY);
            // Because geometry is optional, the component can output just the transform, so
            // SolveInstance ignores the result of reading index 0 and tests for null later
            // instead.
            pManager[0].Optional = true;
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "已重定位的几何体", GH_ParamAccess.item);
            pManager.AddTransformParameter("变换", "X", "变换数据", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            IGH_GeometricGoo geometry = null;
            DA.GetData(0, ref geometry);
            Plane initial = Plane.Unset;
            Plane final = Plane.Unset;

            if (!DA.GetData(1, ref initial)) { return; }
            if (!DA.GetData(2, ref final)) { return; }
            if (!initial.IsValid) { return; }
            if (!final.IsValid) { return; }
            // Equal planes remap nothing, so the original goo is output as-is without a duplicate;
            // with no geometry connected, output 0 receives null.
            if (initial == final) { DA.SetData(0, geometry); DA.SetData(1, Transform.Identity); return; }

            ITransform xform = new Orientation(initial, final);
            DA.SetData(1, xform);

            if (geometry == null) { return; }
            // The transform goes onto a duplicate so the upstream goo is left unchanged; Transform
            // returns the resulting goo, which is why it is reassigned.
            var dup = geometry.DuplicateGeometry();
            dup = dup.Transform(xform.ToMatrix());
            DA.SetData(0, dup);
        }

        public override GH_Exposure Exposure => GH_Exposure.primary;
        public override System.Guid ComponentGuid => new System.Guid("{378D0690-9DA0-4dd1-AB16-1D15246E7C22}");
        protected override System.Drawing.Bitmap Icon => XformComponents.Properties.Resources.Orient_24x24;
    }
}
