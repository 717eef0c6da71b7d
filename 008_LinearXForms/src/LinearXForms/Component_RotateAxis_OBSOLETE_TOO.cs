/*
 * Rotates a duplicate of the geometry by an angle in radians about a line, using the line's start
 * point as the centre and its unit tangent as the axis. All inputs are required. An invalid angle
 * or line ends the solve without a message. Only geometry is output.
 */
using System;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino;
using Rhino.Geometry;

namespace LinearXForms
{
    public class Component_RotateAxis_OBSOLETE_TOO : GH_Component
    {
        public Component_RotateAxis_OBSOLETE_TOO()
          : base("轴旋转", "RotAx",
              "所映射至的三角形",
              "变换", "欧式几何")
        {
        }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
            pManager.AddNumberParameter("角度", "A", "旋转角度(弧度)", GH_ParamAccess.item);
            pManager.AddLineParameter("轴", "X", "旋转轴", GH_ParamAccess.item);
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "已旋转的对象", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            IGH_GeometricGoo geometry = null;
            double angle = double.NaN;
            Line axis = Line.Unset;

            if (!DA.GetData(0, ref geometry)) { return; }
            if (!DA.GetData(1, ref angle)) { return; }
            if (!DA.GetData(2, ref axis)) { return; }
            if (!RhinoMath.IsValidDouble(angle)) { return; }
            // Invalid lines are rejected here, before UnitTangent is taken from them.
            if (!axis.IsValid) { return; }

            // Only the line's start and direction matter, not its length: lines from (0,0,0) to
            // (0,0,1) and from (0,0,0) to (0,0,5) give the same rotation.
            Transform xform = Transform.Rotation(angle, axis.UnitTangent, axis.From);
            var dup = geometry.DuplicateGeometry();
            dup = dup.Transform(xform);
            DA.SetData(0, dup);
        }

        public override GH_Exposure Exposure => GH_Exposure.hidden;
        public override System.Guid ComponentGuid => new System.Guid("{55959599-0B44-4333-8427-A73564EA7FFB}");
        protected override System.Drawing.Bitmap Icon => XformComponents.Properties.Resources.RotateAxis_24x24;
    }
}
