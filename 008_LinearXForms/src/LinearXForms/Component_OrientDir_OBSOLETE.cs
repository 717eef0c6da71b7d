/*
 * Scales, rotates and translates a duplicate of the input geometry so that pA with direction dA
 * ends at pB with direction dB. It applies three separate Rhino transforms in turn rather than one
 * combined matrix. Geometry is required here: any failed read ends the solve. No transform is
 * output.
 */
using System;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;

namespace LinearXForms
{
    public class Component_OrientDir_OBSOLETE : Grasshopper.Kernel.GH_Component
    {
        public Component_OrientDir_OBSOLETE()
          : base("方向定位", "Orient",
              "仅使用方向性约束来定位对象。",
              "变换", "仿射")
        {
        }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
            pManager.AddPointParameter("点A", "pA", "参考之点", GH_ParamAccess.item, Point3d.Origin);
            pManager.AddVectorParameter("A方向", "dA", "参考方向", GH_ParamAccess.item, Vector3d.ZAxis);
            pManager.AddPointParameter("点B", "pB", "目标之点", GH_ParamAccess.item, Point3d.Origin);
            pManager.AddVectorParameter("B方向", "dB", "目标方向", GH_ParamAccess.item, Vector3d.ZAxis);
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "已重定位的几何体", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            IGH_GeometricGoo geometry = null;
            Point3d pA = Point3d.Unset;
            Point3d pB = Point3d.Unset;
            Vector3d dA = Vector3d.Unset;
            Vector3d dB = Vector3d.Unset;

            // The geometry input is not marked optional, so a missing item makes GetData return
            // false and the component outputs nothing.
            if (!DA.GetData(0, ref geometry)) { return; }
            if (!DA.GetData(1, ref pA)) { return; }
            if (!DA.GetData(2, ref dA)) { return; }
            if (!DA.GetData(3, ref pB)) { return; }
            if (!DA.GetData(4, ref dB)) { return; }
            if (!pA.IsValid) { return; }
            if (!dA.IsValid) { return; }
            if (!pB.IsValid) { return; }
            if (!dB.IsValid) { return; }

            // With a zero vector, the length ratio and the rotation direction are undefined, so
            // the solve stops with an error.
            if (dA.IsZero || dB.IsZero) {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "方向向量是零长度的。没有定位的可能性。");
                return;
            }

            var dup = geometry.DuplicateGeometry();
            // The factor is |dB|/|dA| about pA; for example, lengths 4 for dA and 2 for dB give
            // 0.5, halving the geometry around pA.
            var scale = Transform.Scale(pA, dB.Length / dA.Length);
            // Transform on goo can return null; each step checks, so a failed step leaves the
            // output empty instead of passing null into the next Transform call.
            dup = dup.Transform(scale); if (dup == null) { return; }
            var orient = Transform.Rotation(dA, dB, pA);
            dup = dup.Transform(orient); if (dup == null) { return; }
            // Scale and rotation both keep pA fixed, so this translation alone moves pA onto pB.
            var translate = Transform.Translation(pB - pA);
            dup = dup.Transform(translate); if (dup == null) { return; }
            DA.SetData(0, dup);
        }

        public override GH_Exposure Exposure => GH_Exposure.hidden;
        public override System.Guid ComponentGuid => new System.Guid("{4041BE93-6746-4cdb-AA95-929BFF544FB0}");
        protected override System.Drawing.Bitmap Icon => XformComponents.Properties.Resources.OrientDir_24x24;
    }
}
