/*
 * Rotates geometry by an angle, given in radians or degrees, about the Z axis of a plane through
 * its origin. BeforeSolveInstance stores the angle input's degree setting in m_degrees, and
 * SolveInstance uses it to convert the angle before building the Rotation. The transform is output
 * even when no geometry is connected, and geometry is rotated as a duplicate.
 */
using System;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types.Transforms;
using Rhino;
using Rhino.Geometry;

namespace LinearXForms
{
    public class Component_Rotate : GH_Component
    {
        /// <summary>
        /// Degree flag for input 1, set by BeforeSolveInstance and read in SolveInstance to decide
        /// whether the angle needs converting to radians.
        /// </summary>
        private bool m_degrees;

        public Component_Rotate()
          : base("旋转", "Rotate",
              "在平面上旋转一个对象",
              "变换", "欧式几何")
        {
        }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
            // The default is π/2 radians, a quarter turn.
            pManager.AddAngleParameter("角度", "A", "旋转角度(弧度)", GH_ParamAccess.item, 1.5707963267948966);
            pManager.AddPlaneParameter("平面", "P", "旋转平面", GH_ParamAccess.item, Plane.WorldXY);
            pManager[0].Optional = true;
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddGeometryParameter("几何体", "G", "已旋转的对象", GH_ParamAccess.item);
            pManager.AddTransformParameter("变换", "X", "变换数据", GH_ParamAccess.item);
        }

        protected override void BeforeSolveInstance()
        {
            var input = Params.Input[1] as Param_Number;
            // UseDegrees is read from the parameter object itself, so it follows the setting the
            // user chose on that input.
            m_degrees = input.UseDegrees;
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            IGH_GeometricGoo geometry = null;
            DA.GetData(0, ref geometry);
            double angle = double.NaN;
            Plane plane = Plane.Unset;

            if (!DA.GetData(1, ref angle)) { return; }
            if (!DA.GetData(2, ref plane)) { return; }
            if (!RhinoMath.IsValidDouble(angle)) { return; }
            if (!plane.IsValid) { return; }
            // Example: with degrees on, 90 becomes about 1.5708 radians; with degrees off, the
            // number is used as radians unchanged.
            if (m_degrees) angle = RhinoMath.ToRadians(angle);

            // The axis is the plane's normal through its origin, so points on that line stay
            // fixed; the plane's X and Y directions do not affect the result.
            ITransform xform = new Rotation(plane.Origin, plane.ZAxis, angle);
            DA.SetData(1, xform);
            if (geometry == null) { return; }
            var dup = geometry.DuplicateGeometry();
            dup = dup.Transform(xform.ToMatrix());
            DA.SetData(0, dup);
        }

        public override GH_Exposure Exposure => GH_Exposure.primary;
        public override System.Guid ComponentGuid => new System.Guid("{B7798B74-037E-4f0c-8AC7-DC1043D093E0}");
        protected override System.Drawing.Bitmap Icon => XformComponents.Properties.Resources.Rotate_24x24;
    }
}
