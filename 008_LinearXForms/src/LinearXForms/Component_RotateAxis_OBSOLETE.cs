/*
 * Rotates a duplicate of the geometry by an angle in radians around the axis running from point S
 * toward point E. All inputs are required, and the axis defaults to world Z through the origin.
 * Apart from reading the inputs, the only test is for a zero-length axis. Only geometry is output.
 */
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;

namespace LinearXForms
{
    public class Component_RotateAxis_OBSOLETE : GH_Component
    {
        public Component_RotateAxis_OBSOLETE()
          : base("Rotate Axis [OBSOLETE]", "RotAx",
              "This component is obsolete. It has been replaced by another Rotate Axis component",
              "变换", "欧式几何")
        {
        }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "要移动的几何体", GH_ParamAccess.item);
            pManager.AddNumberParameter("角度", "A", "旋转角度(弧度)", GH_ParamAccess.item);
            pManager.AddPointParameter("开始", "S", "轴起始", GH_ParamAccess.item, Point3d.Origin);
            pManager.AddPointParameter("终末", "E", "轴终末", GH_ParamAccess.item, new Point3d(0, 0, 1));
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "已变换的几何体", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            IGH_GeometricGoo geometry = null;
            Point3d S = Point3d.Unset;
            Point3d E = Point3d.Unset;
            double angle = double.NaN;

            if (!DA.GetData(0, ref geometry)) { return; }
            if (!DA.GetData(1, ref angle)) { return; }
            if (!DA.GetData(2, ref S)) { return; }
            if (!DA.GetData(3, ref E)) { return; }

            // If S and E coincide there is no direction to rotate around, so the solve stops with
            // an error; the test is exact, so any nonzero distance passes.
            if (S.DistanceTo(E) == 0.0)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "无法绕零长度轴旋转");
                return;
            }

            // The direction E - S need not be unit length, but its sense decides which way a
            // positive angle turns; for example, S = (0,0,0) and E = (0,0,1) spin the geometry
            // around world Z.
            Transform xform = Transform.Rotation(angle, (E - S), S);
            var dup = geometry.DuplicateGeometry();
            dup = dup.Transform(xform);
            DA.SetData(0, dup);
        }

        public override System.Guid ComponentGuid => new System.Guid("{BEF50D22-E6B3-45fd-B7BE-1C501502186B}");
        /// <summary>
        /// This component has no icon.
        /// </summary>
        protected override System.Drawing.Bitmap Icon => null;
        public override GH_Exposure Exposure => GH_Exposure.hidden;
    }
}
