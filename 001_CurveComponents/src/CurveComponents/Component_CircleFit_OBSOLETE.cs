/*
 * Finds the two circles of a given radius that touch both of two coplanar input circles from
 * outside, and outputs them as Grasshopper circles. SolveInstance reads and checks the inputs,
 * rejects circles whose planes differ, moves B onto A's plane and passes both circles to
 * SolveFilletCircles. That method reduces the problem to a 2D frame with A at the origin and B on
 * the x-axis. SolveFilletCircle finds one fillet center there with the law of cosines, and
 * SolveFilletCircles mirrors it across the axis to get the second answer.
 */
using System;

using Grasshopper.Kernel;
using Rhino;
using Rhino.Geometry;

namespace CurveComponents
{
    public class Component_CircleFit_OBSOLETE : GH_Component
    {
        /// <summary>
        /// Initializes a new instance of the Component_CircleFit_OBSOLETE class.
        /// </summary>
        public Component_CircleFit_OBSOLETE()
          : base("Circle Fit [OBSOLETE]", "CFit",
              "Create tangent circles",
              "曲线", "Spline")
        {
        }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddCircleParameter("圆A", "A", "第一个基准圆", GH_ParamAccess.item);
            pManager.AddCircleParameter("圆B", "B", "第二个基准圆", GH_ParamAccess.item);
            // The radius is passed through with its sign as given; only an invalid double (NaN,
            // infinite or unset) stops the solve further down.
            pManager.AddNumberParameter("半径", "R", "相切圆半径", GH_ParamAccess.item);
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            // Output 0 gets the solution on the +y side of the solving frame and output 1 gets its
            // mirror image; see SolveFilletCircles.
            pManager.AddCircleParameter("拟合A", "A", "第二个相切解算", GH_ParamAccess.item);
            pManager.AddCircleParameter("拟合B", "B", "第二个相切解算", GH_ParamAccess.item);
        }

        /// <summary>
        /// 暴露级别
        /// </summary>
        public override GH_Exposure Exposure
        {
            get
            {
                // Hidden exposure keeps this component off the toolbar, while files that already
                // use it still load.
                return GH_Exposure.hidden;
            }
        }

        /// <summary>
        /// This is the method that actually does the work.
        /// </summary>
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            Circle A = Circle.Unset;
            Circle B = Circle.Unset;
            double radius = double.NaN;

            // A missing input ends the solve quietly and leaves both outputs empty.
            if (!DA.GetData(0, ref A)) { return; }
            if (!DA.GetData(1, ref B)) { return; }
            if (!DA.GetData(2, ref radius)) { return; }

            if (!A.IsValid) { return; }
            if (!B.IsValid) { return; }
            if (!RhinoMath.IsValidDouble(radius)) { return; }

            // This is the signed distance of B's center from A's plane; more than 1e-6 in either
            // direction means B is not in A's plane.
            double distance_between_planes = A.Plane.DistanceTo(B.Center);
            if (Math.Abs(distance_between_planes) > 1e-6)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "输入的圆必须共面");
                return;
            }

            //对齐圆
            Vector3d normal = A.Plane.ZAxis;
            // IsParallelTo returns 0 only for non-parallel normals, so circles whose normals point
            // in opposite directions still pass.
            if (normal.IsParallelTo(B.Plane.ZAxis) == 0)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "输入的圆必须共面");
                return;
            }


            // B is rebuilt on A's plane at the projection of its center, so both circles share one
            // orientation before solving.
            B = new Circle(A.Plane, A.Plane.ClosestPoint(B.Center), B.Radius);

            Circle fillet_pos;
            Circle fillet_neg;
            string failure;

            // On failure the solver leaves its outputs unset and supplies a reason, which is shown
            // after the error prefix.
            if (SolveFilletCircles(A, B, radius, out fillet_pos, out fillet_neg, out failure))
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
            // Returns the cosine of the angle between sides a and b in a triangle whose third side
            // is c, or NaN when a or b is zero.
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
        /// Solves in a 2D frame with A centered at the origin (radius Ra) and B at (Bx, 0) (radius
        /// Rb). (Cx, Cy) is the center of a circle of radius Rc that lies Ra+Rc from A's center and
        /// Rb+Rc from B's center.
        /// </summary>
        static public bool SolveFilletCircle(
            double Bx, double Ra, double Rb, double Rc,
            out double Cx, out double Cy,
            out string failure_reason)
        {
            Cx = 0;
            Cy = 0;
            failure_reason = null;

            // A zero center distance is rejected before it can reach the cosine rule.
            if (Bx == 0)
            {
                failure_reason = "A和B同心。";
                return false;
            }

            // B's far edge along the axis does not pass A's edge, so B lies inside A; touching
            // from inside counts as inside.
            if (Bx + Rb <= Ra)
            {
                failure_reason = "圆B被包含在圆A中。";
                return false;
            }

            // Likewise, A lies inside B when A's far edge at -Ra is not left of B's far edge at Bx
            // - Rb.
            if (Bx - Rb <= -Ra)
            {
                failure_reason = "圆A被包含在圆B中。";
                return false;
            }

            // The triangle of centers needs Bx < (Ra+Rc) + (Rb+Rc). At equality the circles meet
            // in a single point with Cy = 0, and that case is rejected too.
            if (Bx - (Ra + Rb) >= 2 * Rc)
            {
                failure_reason = "A和B之间的间隙相对于圆角半径显得太大。";
                return false;
            }

            // The triangle has sides Ra+Rc (A to fillet center), Bx (A to B) and Rb+Rc (B to
            // fillet center), and prod is the cosine of the angle at A. Example: Ra = Rb = 1, Bx =
            // 4, Rc = 2 gives (9 + 16 - 9) / 24 = 0.667.
            double prod = CosineRule(Ra + Rc, Bx, Rb + Rc);
            if (double.IsNaN(prod))
            {
                failure_reason = "余弦定理中的分母无效。";
                return false;
            }

            // This is the angle at A measured from the axis; in the example it is about 0.841 rad.
            double R = Math.Acos(prod);

            // Converts polar to Cartesian from A's center. The example gives Cx = 3 * 0.667 = 2
            // and Cy = 3 * 0.745 = 2.236, which lies exactly 3 from B at (4, 0), as required.
            Cx = (Ra + Rc) * Math.Cos(R);
            Cy = (Ra + Rc) * Math.Sin(R);
            return true;
        }

        /// <summary>
        /// Turns the 2D answer into two circles in A's plane; both outputs stay Circle.Unset if the
        /// 2D solve fails.
        /// </summary>
        static public bool SolveFilletCircles(
            Circle A, Circle B,
            double fillet_radius,
            out Circle fillet_pos, out Circle fillet_neg,
            out string failure_reason)
        {
            fillet_pos = Circle.Unset;
            fillet_neg = Circle.Unset;
            double Cx, Cy;
            if (!SolveFilletCircle(
                A.Center.DistanceTo(B.Center), A.Radius, B.Radius, fillet_radius,
                out Cx, out Cy,
                out failure_reason))
            {
                return false;
            }

            //建立平面
            Plane plane = A.Plane;
            // Taking origin minus B's center and then reversing it makes x run from A's center
            // toward B, which matches the 2D frame where B sits on +x.
            Vector3d xVector = plane.Origin - B.Center;
            xVector.Unitize();
            xVector.Reverse();
            // x × z lies in A's plane at right angles to x, and it decides which side counts as
            // positive.
            Vector3d yVector = Vector3d.CrossProduct(xVector, plane.ZAxis);
            plane = new Plane(plane.Origin, xVector, yVector);

            // The center is placed at (Cx, Cy) in the new frame.
            fillet_pos = new Circle(plane, plane.Origin + plane.XAxis * Cx + plane.YAxis * Cy, fillet_radius);
            // The mirrored center at (Cx, -Cy) gives the second tangent circle.
            fillet_neg = new Circle(plane, plane.Origin + plane.XAxis * Cx - plane.YAxis * Cy, fillet_radius);

            return true;
        }

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{0A80E903-E15B-4992-9675-19B2C488E853}"); }
        }
    }
}
