/*
 * Finds the two lines from a point to where they touch a circle lying in the point's plane, for a
 * Grasshopper component. SolveInstance rejects a point off the circle's plane and hands the rest
 * to SolveTangents. That method solves in world XY with the circle at the origin and the point on
 * +x. It then moves both lines onto the circle's plane and rotates them about the circle's center
 * so the +x direction turns toward the real point.
 */
using System;

using Grasshopper.Kernel;
using Rhino.Geometry;

namespace CurveComponents
{
    public class Component_TangentLines : GH_Component
    {
        /// <summary>
        /// Initializes a new instance of the Component_TangentLines class.
        /// </summary>
        public Component_TangentLines()
          : base("切线", "Tan",
              "在点和圆之间创建切线", "曲线", "Primitive")
        {
        }

        /// <summary>
        /// 根据输入输出的数值，要求创建输入端。
        /// </summary>
        /// <param name="pManager"></param>
        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddPointParameter("点", "P", "切线上的点", GH_ParamAccess.item);
            pManager.AddCircleParameter("圆", "C", "基准圆", GH_ParamAccess.item);
        }

        /// <summary>
        /// 根据输入输出的数值，要求创建栏位。
        /// </summary>
        /// <param name="pManager"></param>
        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddLineParameter("切线1", "T1", "首条切线", GH_ParamAccess.item);
            pManager.AddLineParameter("切线2", "T2", "第二条切线", GH_ParamAccess.item);
        }

        /// <summary>
        /// This is the method that actually does the work.
        /// </summary>
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            Point3d point = Point3d.Unset;
            Circle circle = Circle.Unset;

            if (!DA.GetData(0, ref point)) { return; }
            if (!DA.GetData(1, ref circle)) { return; }

            if (!point.IsValid) { return; }
            if (!circle.IsValid) { return; }

            // This is the signed distance from the circle's plane; beyond 0.0001 in either
            // direction the component reports an error and outputs nothing.
            double distanceToPlane = circle.Plane.DistanceTo(point);
            if (Math.Abs(distanceToPlane) > .0001)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "点必须与圆共面");
                return;
            }

            Line t0;
            Line t1;
            string failure;
            if (SolveTangents(point, circle, out t0, out t1, out failure))
            {
                DA.SetData(0, t0);
                DA.SetData(1, t1);
            }
            else
            {
                // A point on or inside the circle produces a warning rather than an error, and
                // both outputs stay empty.
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, failure);
            }
        }



        /// <summary>
        /// Each line runs from the point to a touching point on the circle; the out lines stay
        /// Line.Unset when false is returned.
        /// </summary>
        public static bool SolveTangents(Point3d point, Circle circle, out Line tan0, out Line tan1, out string failure)
        {
            tan0 = Line.Unset;
            tan1 = Line.Unset;
            failure = null;


            double R = circle.Radius;
            double d = point.DistanceTo(circle.Center);

            // d <= R covers points inside the circle and points exactly on it.
            if (d <= R)
            {
                failure = "圆包含点，不可能有切线";
                return false;
            }

            //创建世界坐标系单位圆和基准点
            Circle unit_circle = new Circle(Plane.WorldXY, R);
            Point3d reference_point = new Point3d(d, 0.0, 0.0);

            //切线上的基准三角形
            double r_over_d = R / d;
            // Clamping only keeps Acos defined when rounding pushes the ratio past ±1.
            if (r_over_d <= -1.0) { r_over_d = -1.0; }
            if (r_over_d >= 1.0) { r_over_d = 1.0; }
            double A = Math.Acos(r_over_d);

            tan0.From = reference_point;
            // In the example this gives (0.5, 0.866). The step (1.5, -0.866) from there to the
            // point at (2, 0) is perpendicular to that radius.
            tan0.To = unit_circle.PointAt(A);

            tan1.From = reference_point;
            // The second touching point mirrors the first below the axis.
            tan1.To = unit_circle.PointAt(-A);

            //将结果转换到所需的坐标系
            if (circle.Plane != Plane.WorldXY)
            {
                // Maps world XY onto the circle's plane and takes the origin to the circle's
                // center; it is skipped when the plane already is world XY.
                Transform basis = Transform.ChangeBasis(circle.Plane, Plane.WorldXY);

                tan0.Transform(basis);
                tan1.Transform(basis);
            }

            //以圆为轴旋转结果直到到达原始点
            double x, y;
            // These are the real point's plane coordinates relative to the center; their atan2 is
            // the angle +x must turn about the normal to reach the point.
            circle.Plane.ClosestParameter(point, out x, out y);

            if (x != 0.0 || y != 0.0)
            {
                double angle = Math.Atan2(y, x);
                Transform xform = Transform.Rotation(angle, circle.Normal, circle.Center);
                tan0.Transform(xform);
                tan1.Transform(xform);
            }

            return true;
        }

        public override GH_Exposure Exposure
        {
            get
            {
                return GH_Exposure.primary | GH_Exposure.obscure;
            }
        }

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{EA0F0996-AF7A-481d-8099-09C041E6C2D5}"); }
        }

        /// <summary>
        /// Gets the Bitmap icon for this component.
        /// </summary>
        protected override System.Drawing.Bitmap Icon
        {
            get { return CurveComponents.Properties.Resources.CirclePointTan_24x24; }
        }
    }
}
