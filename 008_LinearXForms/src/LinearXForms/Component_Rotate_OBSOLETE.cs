/*
 * Rotates a duplicate of the geometry by an angle in radians around the Z axis of a plane through
 * its origin, and outputs only the geometry. All inputs are required, and the angle has no
 * default, so an unconnected angle ends the solve. Angles that IsValidDouble rejects and invalid
 * planes also end it.
 */
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino;
using Rhino.Geometry;

namespace LinearXForms
{
    public class Component_Rotate_OBSOLETE : GH_Component
    {
        public Component_Rotate_OBSOLETE()
          : base("Rotate", "Rotate",
              "在平面上旋转一个对象",
              "变换", "欧式几何")
        {
        }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
            pManager.AddNumberParameter("角度", "A", "旋转角度(弧度)", GH_ParamAccess.item);
            pManager.AddPlaneParameter("平面", "P", "旋转平面", GH_ParamAccess.item, Plane.WorldXY);
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "已旋转的对象", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            IGH_GeometricGoo geometry = null;
            double angle = double.NaN;
            Plane plane = Plane.Unset;

            if (!DA.GetData(0, ref geometry)) { return; }
            if (!DA.GetData(1, ref angle)) { return; }
            if (!DA.GetData(2, ref plane)) { return; }
            if (!RhinoMath.IsValidDouble(angle)) { return; }
            if (!plane.IsValid) { return; }

            // Only the plane's origin and Z axis are used; for example, with the default WorldXY
            // plane and an angle of π, the geometry turns half a circle about world Z.
            Transform xform = Transform.Rotation(angle, plane.ZAxis, plane.Origin);
            var dup = geometry.DuplicateGeometry();
            dup = dup.Transform(xform);
            DA.SetData(0, dup);
        }

        public override GH_Exposure Exposure => GH_Exposure.hidden;
        public override System.Guid ComponentGuid => new System.Guid("{B661519D-43FD-4e5a-B244-D54D9FAE2BDE}");
        protected override System.Drawing.Bitmap Icon => XformComponents.Properties.Resources.Rotate_24x24;
    }
}
