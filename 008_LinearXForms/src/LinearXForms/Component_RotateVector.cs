/*
 * Rotates geometry about a centre point so that one direction turns onto another. The transform is
 * output even when no geometry is connected. Zero vectors are handled case by case: when both are
 * zero the result is identity, and when only one is zero an error is reported and nothing is
 * output. When geometry is present, a duplicate is transformed.
 */
using Grasshopper.Kernel;
using System;
using System.Linq;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;

namespace LinearXForms
{
    public class Component_RotateVector : GH_Component
    {
        public Component_RotateVector()
          : base("方向旋转", "Rotate",
              "将对象从一个方向旋转到另一个。",
              "变换", "欧式几何")
        {
        }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
            pManager.AddPointParameter("中心", "C", "旋转中心点", GH_ParamAccess.item, Point3d.Origin);
            pManager.AddVectorParameter("自", "F", "初始方向", GH_ParamAccess.item, Vector3d.XAxis);
            pManager.AddVectorParameter("至", "T", "最终方向", GH_ParamAccess.item, Vector3d.YAxis);
            // Optional geometry lets the component output only the transform, so the read of index
            // 0 below is not checked.
            pManager[0].Optional = true;
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "已旋转的对象", GH_ParamAccess.item);
            pManager.AddTransformParameter("变换", "X", "变换数据", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            IGH_GeometricGoo geometry = null;
            DA.GetData(0, ref geometry);
            // These starting values are replaced by GetData, since those inputs have defaults; a
            // failed read returns before they are used.
            Point3d central = Point3d.Origin;
            Vector3d from = Vector3d.Zero;
            Vector3d to = Vector3d.Zero;

            if (!DA.GetData(1, ref central)) { return; }
            if (!DA.GetData(2, ref from)) { return; }
            if (!DA.GetData(3, ref to)) { return; }
            if (!central.IsValid) { return; }

            Transform xform = Transform.Unset;
            // Both zero means there is nothing to turn, so identity is used; exactly one zero has
            // no defined rotation, so the solve stops with an error naming that vector.
            if (from.IsZero)
            {
                if (to.IsZero) { xform = Transform.Identity; }
                else { AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "自向量零长度"); return; }
            }
            else
            {
                if (to.IsZero) { AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "至向量零长度"); return; }
                // With the default inputs, X turning onto Y gives a quarter turn about world Z
                // through C, because the rotation axis is perpendicular to both directions.
                xform = Transform.Rotation(from, to, central);
            }
            DA.SetData(1, xform);
            if (geometry == null) { return; }
            var emitted = geometry.DuplicateGeometry();
            emitted = emitted.Transform(xform);
            DA.SetData(0, emitted);
        }

        public override GH_Exposure Exposure => GH_Exposure.primary | GH_Exposure.obscure;
        public override System.Guid ComponentGuid => new System.Guid("{5EDAEA74-32CB-4586-BD72-66694EB73160}");
        protected override System.Drawing.Bitmap Icon => XformComponents.Properties.Resources.RotateVector_24x24;
    }
}
