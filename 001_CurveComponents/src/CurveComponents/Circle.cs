/*
 * Three Grasshopper components output a circle: from a plane and radius, from a center, normal and
 * radius, or through three points. Each SolveInstance reads its inputs by index and returns with
 * no output if any read fails or any value is invalid. Only after these checks does it build the
 * Rhino Circle. The first two components take the absolute radius, and the three-point component
 * also outputs the fitted plane and radius.
 */
using Grasshopper.Kernel;
using Rhino.Geometry;
using System;

namespace CurveComponents
{
    /// <summary>
    /// Builds a circle from a base plane and a radius, with defaults of the world XY plane and
    /// radius 1.
    /// </summary>
    public class Component_Circle : GH_Component, IGH_InitCodeAware
    {
        public override GH_Exposure Exposure => GH_Exposure.secondary;

        public override Guid ComponentGuid => new Guid("{807B86E3-BE8D-4970-92B5-F8CDCB45B06B}");

        protected override System.Drawing.Bitmap Icon => Properties.Resources.Circle_24x24;

        public Component_Circle()
            : base("圆", "Cir", "创建一个由基准平面和半径定义的圆。", "曲线", "Primitive")
        {
        }

        /// <summary>
        /// Sets initial parameters.
        /// </summary>
        /// <param name="code"></param>
        public void SetInitCode(string code)
        {
            // Index 1 is the radius input, so init code typed when the component is placed sets
            // the radius.
            AssignInitCodeToInputParameter(1, code);
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddPlaneParameter("平面", "P", "圆的基准平面", GH_ParamAccess.item, Plane.WorldXY);
            pManager.AddNumberParameter("半径", "R", "圆的半径", GH_ParamAccess.item, 1.0);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCircleParameter("圆", "C", "产生的圆", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            Plane P = Plane.Unset;
            if (!DA.GetData(0, ref P)) return;
            if (!P.IsValid) return;
            double R = double.NaN;
            if (!DA.GetData(1, ref R)) return;
            // A NaN or infinite radius gives no output. Math.Abs turns a negative radius into its
            // size, so R = −2 draws a circle of radius 2.
            if (!Rhino.RhinoMath.IsValidDouble(R)) return;
            Circle C = new Circle(P, Math.Abs(R));
            DA.SetData(0, C);
        }
    }

    /// <summary>
    /// Builds a circle from a center, a normal and a radius. The normal sets the orientation, and
    /// the in-plane axes come from the Plane constructor.
    /// </summary>
    public class Component_CircleCNR : GH_Component, IGH_InitCodeAware
    {
        public override GH_Exposure Exposure => GH_Exposure.secondary | GH_Exposure.obscure;

        public override Guid ComponentGuid => new Guid("{D114323A-E6EE-4164-946B-E4CA0CE15EFA}");

        protected override System.Drawing.Bitmap Icon => Properties.Resources.CircleCNR_24x24;

        public Component_CircleCNR()
          : base("圆CNR", "圆", "创建一个由中心，法线和半径定义的圆。", "曲线", "Primitive")
        {
        }

        /// <summary>
        /// Sets initial parameters.
        /// </summary>
        /// <param name="code"></param>
        public void SetInitCode(string code)
        {
            // Here the radius is index 2 because the center and normal come first.
            AssignInitCodeToInputParameter(2, code);
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddPointParameter("中心", "C", "中心点", GH_ParamAccess.item);
            pManager.AddVectorParameter("法向", "N", "圆平面的法线向量", GH_ParamAccess.item, Vector3d.ZAxis);
            pManager.AddNumberParameter("半径", "R", "圆的半径", GH_ParamAccess.item, 1.0);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCircleParameter("圆", "C", "产生的圆", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            Point3d P = Point3d.Unset;
            Vector3d N = Vector3d.Unset;
            double R = double.NaN;
            // All three values are read before any of them is validated, and a failed read on any
            // one ends the solve.
            if (!DA.GetData(0, ref P)) return;
            if (!DA.GetData(1, ref N)) return;
            if (!DA.GetData(2, ref R)) return;
            if (!P.IsValid) return;
            if (!N.IsValid) return;
            if (!Rhino.RhinoMath.IsValidDouble(R)) return;
            Circle C = new Circle(new Plane(P, N), Math.Abs(R));
            DA.SetData(0, C);
        }
    }

    /// <summary>
    /// Builds a circle through three points. Unlike the other two components, it reports an error
    /// when no circle exists instead of returning silently.
    /// </summary>
    public class Component_Circle3Pt : GH_Component
    {
        public override GH_Exposure Exposure => GH_Exposure.secondary;

        public override Guid ComponentGuid => new Guid("{47886835-E3FF-4516-A3ED-1B419F055464}");

        protected override System.Drawing.Bitmap Icon => Properties.Resources.Circle3Pt_24x24;

        public Component_Circle3Pt()
          : base("圆3点", "圆", "创建一个由三点定义的圆。", "曲线", "Primitive")
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddPointParameter("点A", "A", "圆上第一点", GH_ParamAccess.item);
            pManager.AddPointParameter("点B", "B", "圆上第二点", GH_ParamAccess.item);
            pManager.AddPointParameter("点C", "C", "圆上第三点", GH_ParamAccess.item);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCircleParameter("圆", "C", "产生的圆", GH_ParamAccess.item);
            pManager.AddPlaneParameter("平面", "P", "圆平面", GH_ParamAccess.item);
            pManager.AddNumberParameter("半径", "R", "圆半径", GH_ParamAccess.item);
            // Output 1, the plane, is hidden from the viewport preview.
            pManager.HideParameter(1);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            Point3d A = Point3d.Unset;
            Point3d B = Point3d.Unset;
            Point3d C = Point3d.Unset;
            if (!DA.GetData(0, ref A)) return;
            if (!DA.GetData(1, ref B)) return;
            if (!DA.GetData(2, ref C)) return;
            if (!A.IsValid) return;
            if (!B.IsValid) return;
            if (!C.IsValid) return;
            Circle Cir = new Circle(A, B, C);
            // Points with no unique circle through them, such as collinear points, give an invalid
            // circle, which is reported with no outputs set.
            if (!Cir.IsValid)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "三点不可以共线");
                return;
            }
            DA.SetData(0, Cir);
            DA.SetData(1, Cir.Plane);
            DA.SetData(2, Cir.Radius);
        }
    }
}
