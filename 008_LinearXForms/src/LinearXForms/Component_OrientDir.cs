/*
 * Moves geometry so that a reference point and direction land on a target point and direction,
 * also matching the directions' lengths. The transform is a compound of three parts: a uniform
 * scale about pA by |dB|/|dA|, a rotation about pA turning dA onto dB, and a translation by pB -
 * pA. It is output on X even when no geometry is connected. When geometry is present, a duplicate
 * is transformed by the combined matrix.
 */
using System;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Types.Transforms;
using Rhino.Geometry;

namespace LinearXForms
{
    public class Component_OrientDir : Grasshopper.Kernel.GH_Component
    {
        public Component_OrientDir()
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
            // Optional geometry lets the component produce only the transform, so the read of
            // index 0 below is not checked.
            pManager[0].Optional = true;
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "已重定位的几何体", GH_ParamAccess.item);
            pManager.AddTransformParameter("变换","X", "变换数据", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            IGH_GeometricGoo geometry = null;
            DA.GetData(0, ref geometry);
            Point3d pA = Point3d.Unset;
            Point3d pB = Point3d.Unset;
            Vector3d dA = Vector3d.Unset;
            Vector3d dB = Vector3d.Unset;

            if (!DA.GetData(1, ref pA)) { return; }
            if (!DA.GetData(2, ref dA)) { return; }
            if (!DA.GetData(3, ref pB)) { return; }
            if (!DA.GetData(4, ref dB)) { return; }
            if (!pA.IsValid) { return; }
            if (!dA.IsValid) { return; }
            if (!pB.IsValid) { return; }
            if (!dB.IsValid) { return; }

            // A zero vector makes the scale ratio a division by zero or a zero factor and gives
            // the rotation no direction, so the solve stops with an error.
            if (dA.IsZero || dB.IsZero)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "方向向量是零长度的。没有定位的可能性。");
                return;
            }

            GH_Transform xform = new GH_Transform();
            // Example: |dA| = 2 and |dB| = 6 give a factor of 3 about pA, so the reference
            // direction's length grows to match the target's.
            xform.CompoundTransforms.Add(new Scale(pA, dB.Length / dA.Length));
            // Scaling and rotating both about pA keep pA fixed, so the translation that follows
            // carries pA exactly onto pB; changing either centre would break that.
            xform.CompoundTransforms.Add(new Rotation(pA, dA, dB));
            xform.CompoundTransforms.Add(new Translation(pB - pA));
            xform.ClearCaches();

            DA.SetData(1, xform);

            if (geometry == null) { return; }
            var emitted = geometry.DuplicateGeometry();
            // Value gives the single matrix for the whole compound, applied to the duplicate in
            // one call.
            emitted = emitted.Transform(xform.Value);
            DA.SetData(0, emitted);
        }

        public override GH_Exposure Exposure => GH_Exposure.secondary;
        public override System.Guid ComponentGuid => new System.Guid("{1602B2CC-007C-4b79-8926-0067C6184E44}");
        protected override System.Drawing.Bitmap Icon => XformComponents.Properties.Resources.OrientDir_24x24;
    }
}
