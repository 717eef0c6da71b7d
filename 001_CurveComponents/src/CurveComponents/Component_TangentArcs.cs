/*
 * Builds the two arcs of a given radius that run from circle A to circle B, each touching both
 * circles from outside, for a Grasshopper component. SolveInstance checks the inputs and
 * coplanarity, moves B onto A's plane and calls SolveFilletArcs. That method gets a fillet-circle
 * center in a 2D frame from SolveFilletArc, which keeps the same law-of-cosines checks as the
 * circle-fit solver, then maps that center and its mirror into A's plane. Each arc starts at the
 * touching point on A, ends at the touching point on B, and passes through a third point on its
 * fillet circle.
 */
using System;

using Grasshopper.Kernel;
using Rhino;
using Rhino.Geometry;

namespace CurveComponents
{
    public class Component_TangentArcs : GH_Component
    {
        /// <summary>
        /// Initializes a new instance of the Component_TangentArcs class.
        /// </summary>
        public Component_TangentArcs()
          : base("相切圆弧", "TArc",
              "于两圆之间创建相切的圆弧", "曲线", "Primitive")
        {
        }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddCircleParameter("圆A", "A", "第一个基准圆", GH_ParamAccess.item);
            pManager.AddCircleParameter("圆B", "B", "第二个基准圆", GH_ParamAccess.item);
            // This is the radius of the circle each output arc lies on, so it must be large enough
            // to bridge the gap between A and B.
            pManager.AddNumberParameter("半径", "R", "相切圆弧的半径", GH_ParamAccess.item);
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddArcParameter("圆弧A", "A", "第一个相切圆弧解", GH_ParamAccess.item);
            pManager.AddArcParameter("圆弧B", "B", "第二个相切圆弧解", GH_ParamAccess.item);
        }

        /// <summary>
        /// This is the method that actually does the work.
        /// </summary>
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            Circle A = Circle.Unset;
            Circle B = Circle.Unset;
            double radius = 0;

            if (!DA.GetData(0, ref A)) { return; }
            if (!DA.GetData(1, ref B)) { return; }
            if (!DA.GetData(2, ref radius)) { return; }

            if (!A.IsValid) { return; }
            if (!B.IsValid) { return; }
            if (!RhinoMath.IsValidDouble(radius)) { return; }

            // This is the signed distance of B's center from A's plane; more than 1e-6 in either
            // direction is reported as non-coplanar input.
            double distance_between_planes = A.Plane.DistanceTo(B.Center);
            if (Math.Abs(distance_between_planes) > 1e-6)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "输入的圆必须共面");
                return;
            }

            //对齐圆
            Vector3d normal = A.Plane.ZAxis;
            // IsParallelTo returns 0 only for non-parallel normals, so opposite normals are
            // accepted.
            if (normal.IsParallelTo(B.Plane.ZAxis) == 0)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "输入的圆必须共面");
                return;
            }


            // B is rebuilt on A's plane at the projection of its center, so the frame in
            // SolveFilletArcs uses one shared plane.
            B = new Circle(A.Plane, A.Plane.ClosestPoint(B.Center), B.Radius);

            Arc fillet_pos;
            Arc fillet_neg;
            string failure;

            // On failure both outputs stay empty and the solver's reason follows the error prefix.
            if (SolveFilletArcs(A, B, radius, out fillet_pos, out fillet_neg, out failure))
            {
                DA.SetData(0, fillet_pos);
                DA.SetData(1, fillet_neg);
            }
            else
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "失败:" + failure);
            }
        }


        /// <summary>
        /// 余弦定理
        /// </summary>
        /// <param name="a"></param>
        /// <param name="b"></param>
        /// <param name="c"></param>
        /// <returns></returns>
        static public double CosineRule(double a, double b, double c)
        {
            // Returns the cosine of the angle between sides a and b in a triangle with third side
            // c, or NaN when a or b is zero.
            double denominator = 2 * a * b;
            if (denominator == 0)
            {
                return double.NaN;
            }

            double numerator = a * a + b * b - c * c;

            double result = numerator / denominator;

            return result;
        }


        /// <summary>
        /// Uses a frame with A at the origin and B at (Bx, 0). (Cx, Cy) lies Ra+Rc from A's center
        /// and Rb+Rc from B's center, so a circle of radius Rc there touches both circles from
        /// outside.
        /// </summary>
        static public bool SolveFilletArc(
            double Bx, double Ra, double Rb, double Rc,
            out double Cx, out double Cy,
            out string failure_reason)
        {
            Cx = 0;
            Cy = 0;
            failure_reason = null;

            if (Bx == 0)
            {
                failure_reason = "A和B同心。";
                return false;
            }

            // B does not reach past A's edge along the axis, so B is inside A; inner touching
            // counts.
            if (Bx + Rb <= Ra)
            {
                failure_reason = "圆B被包含在圆A中。";
                return false;
            }

            // A does not reach past B's far edge, so A is inside B.
            if (Bx - Rb <= -Ra)
            {
                failure_reason = "圆A被包含在圆B中。";
                return false;
            }

            // A gap of 2 * Rc or more between the circles cannot be spanned; at exactly 2 * Rc
            // only a single touching point would exist.
            if (Bx - (Ra + Rb) >= 2 * Rc)
            {
                failure_reason = "A和B之间的间隙相对于圆角半径显得太大。";
                return false;
            }

            // The sides are A to fillet center, A to B, and B to fillet center, giving the cosine
            // of the angle at A. Example: Ra = Rb = 1, Bx = 4, Rc = 2 gives 16 / 24 = 0.667.
            double prod = CosineRule(Ra + Rc, Bx, Rb + Rc);
            if (double.IsNaN(prod))
            {
                failure_reason = "余弦定理中的分母无效。";
                return false;
            }

            double R = Math.Acos(prod);

            // The example gives Cx = 2 and Cy = 2.236, which lies 3 from both A's center and B's
            // center.
            Cx = (Ra + Rc) * Math.Cos(R);
            Cy = (Ra + Rc) * Math.Sin(R);
            return true;
        }

        /// <summary>
        /// Both arcs stay Arc.Unset when the 2D solve fails.
        /// </summary>
        static public bool SolveFilletArcs(
            Circle A, Circle B,
            double fillet_radius,
            out Arc fillet_pos, out Arc fillet_neg,
            out string failure_reason)
        {
            fillet_pos = Arc.Unset;
            fillet_neg = Arc.Unset;
            double Cx, Cy;
            if (!SolveFilletArc(
                A.Center.DistanceTo(B.Center), A.Radius, B.Radius, fillet_radius,
                out Cx, out Cy,
                out failure_reason))
            {
                return false;
            }


            //建立平面
            Vector3d xVector = B.Center - A.Center;
            // The frame has its origin at A's center and x pointing toward B, so (Cx, Cy) from
            // SolveFilletArc can be read directly with PointAt.
            Vector3d zVector = A.Normal;
            Vector3d yVector = Vector3d.CrossProduct(xVector, zVector);
            Plane plane = new Plane(A.Center, xVector, yVector);


            //建立圆弧
            Point3d arc0_end = plane.PointAt(Cx, Cy);
            Point3d arc1_end = plane.PointAt(Cx, -Cy);

            // The point of A nearest a fillet center lies on the line of centers, because the two
            // circles touch there at distance Ra + Rc, so it becomes the arc's start.
            Point3d arc0_end_on_A = A.ClosestPoint(arc0_end);
            Point3d arc1_end_on_A = A.ClosestPoint(arc1_end);
            // In the same way, the nearest points on B become the arc ends.
            Point3d arc0_end_on_B = B.ClosestPoint(arc0_end);
            Point3d arc1_end_on_B = B.ClosestPoint(arc1_end);

            // This is the midpoint of the two input centers, computed from the plane origins.
            Point3d AB_center = new Point3d(
                0.5 * (A.Plane.OriginX + B.Plane.OriginX),
                0.5 * (A.Plane.OriginY + B.Plane.OriginY),
                0.5 * (A.Plane.OriginZ + B.Plane.OriginZ));

            // Gives a unit direction from each fillet center toward that midpoint.
            Vector3d arc0_tangent = (AB_center - arc0_end);
            Vector3d arc1_tangent = (AB_center - arc1_end);
            arc0_tangent.Unitize();
            arc1_tangent.Unitize();

            // Stepping one fillet radius from the center in that direction lands on the fillet
            // circle on the side facing the midpoint. Example: center (2, 2.236) and midpoint (2,
            // 0) give (2, 0.236).
            Point3d arc0_off = arc0_end + arc0_tangent * fillet_radius;
            Point3d arc1_off = arc1_end + arc1_tangent * fillet_radius;

            // The three-point Arc runs from the point on A, through the interior point, to the
            // point on B.
            fillet_pos = new Arc(arc0_end_on_A, arc0_off, arc0_end_on_B);
            fillet_neg = new Arc(arc1_end_on_A, arc1_off, arc1_end_on_B);

            return true;
        }

        /// <summary>
        /// 暴露级别
        /// </summary>
        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.tertiary | GH_Exposure.obscure; }
        }
        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{F1C0783B-60E9-42a7-8081-925BC755494C}"); }
        }

        /// <summary>
        /// Gets the Bitmap icon for this component.
        /// </summary>
        protected override System.Drawing.Bitmap Icon
        {
            get { return CurveComponents.Properties.Resources.CircleTT_24x24; }
        }
    }
}
