/*
 * Remaps a duplicate of the geometry from plane A to plane B by multiplying two change-of-basis
 * matrices, and outputs only the geometry. All three inputs are required. Plane B has no default,
 * so it must be connected. A failed read or an invalid plane ends the solve with no output.
 */
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;

namespace LinearXForms
{
    public class Component_Orient_OBSOLETE : GH_Component
    {
        public Component_Orient_OBSOLETE()
            : base("Orient", "Orient",
              "定位一个对象。定位有时被称为“更改基准变换”。它允许将几何体从一个坐标系重新映射到另一个坐标系。",
              "变换", "欧式几何")
        {
        }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
            pManager.AddPlaneParameter("初始", "A", "参考之平面", GH_ParamAccess.item, Plane.WorldXY);
            pManager.AddPlaneParameter("最终", "B", "目标平面", GH_ParamAccess.item);
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "已重定位的几何体", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            IGH_GeometricGoo geometry = null;
            Plane initial = Plane.Unset;
            Plane final = Plane.Unset;

            if (!DA.GetData(0, ref geometry)) { return;}
            if (!DA.GetData(1, ref initial)) { return; }
            if (!DA.GetData(2, ref final)) { return; }
            if (!initial.IsValid) { return; }
            if (!final.IsValid) { return; }
            // Equal planes make the remap an identity, so the original goo is passed through
            // without being duplicated.
            if (initial == final) { DA.SetData(0, geometry); return; }

            Transform cob1 = Transform.ChangeBasis(Plane.WorldXY, initial);
            Transform cob2 = Transform.ChangeBasis(final, Plane.WorldXY);
            // Rhino applies matrices to column vectors, so cob2 * cob1 runs cob1 first and then
            // cob2; swapping the factors would give a different matrix.
            Transform xform = cob2 * cob1;

            var dup = geometry.DuplicateGeometry();
            dup = dup.Transform(xform);
            DA.SetData(0, dup);
        }

        public override GH_Exposure Exposure => GH_Exposure.hidden;
        public override System.Guid ComponentGuid => new System.Guid("{A35811BC-1034-4491-ACB8-608A8CFA27B1}");
        protected override System.Drawing.Bitmap Icon => XformComponents.Properties.Resources.Orient_24x24;
    }
}
