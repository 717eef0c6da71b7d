/*
 * Finds the two exterior tangent lines of two coplanar circles, which touch both circles on the
 * same side, for a Grasshopper component. SolveInstance checks that B's center lies in A's plane
 * and that the normals are parallel within one degree, then calls SolveExteriorTangents. That
 * method places A at the world origin and B on +x and computes the touching points there. It then
 * maps the lines onto A's plane and rotates them about A's center toward B's actual position.
 */
using System;

using Grasshopper.Kernel;
using Rhino;
using Rhino.Geometry;

namespace CurveComponents
{
    public class Component_TangentLinesEx : GH_Component
    {
        /// <summary>
        /// Initializes a new instance of the Component_TangentLinesEx class.
        /// </summary>
        public Component_TangentLinesEx()
          : base("切线(外)", "TanEx",
              "在两圆间创建外切线", "曲线", "Primitive")
        {
        }

        /// <summary>
        /// 根据输入输出的数值，要求创建输入端。
        /// </summary>
        /// <param name="pManager"></param>
        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddCircleParameter("圆A", "A", "第一个基准圆", GH_ParamAccess.item);
            pManager.AddCircleParameter("圆B", "B", "第二个基准圆", GH_ParamAccess.item);
        }

        /// <summary>
        /// 根据输入输出的数值，要求创建栏位。
        /// </summary>
        /// <param name="pManager"></param>
        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddLineParameter("切线1", "T1", "首条外切线", GH_ParamAccess.item);
            pManager.AddLineParameter("切线2", "T2", "第二条外切线", GH_ParamAccess.item);
        }

        /// <summary>
        /// This is the method that actually does the work.
        /// </summary>
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            Circle circle0 = Circle.Unset;
            Circle circle1 = Circle.Unset;

            if (!DA.GetData(0, ref circle0)) { return; }
            if (!DA.GetData(1, ref circle1)) { return; }

            if (!circle0.IsValid) { return; }
            if (!circle1.IsValid) { return; }

            // This is the signed distance of B's center from A's plane, with a tolerance of
            // 0.0001.
            double distanceToPlane = circle0.Plane.DistanceTo(circle1.Center);
            if (Math.Abs(distanceToPlane) > .0001)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "输入的圆必须共面");
                return;
            }

            Vector3d z0 = circle0.Plane.ZAxis;
            Vector3d z1 = circle1.Plane.ZAxis;
            // Normals within one degree of parallel or antiparallel pass; IsParallelTo returns 0
            // otherwise.
            if (z0.IsParallelTo(z1, RhinoMath.ToRadians(1.0)) == 0)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "输入的圆必须共面");
                return;
            }

            Line tan0, tan1;
            string failure;
            if (SolveExteriorTangents(circle0, circle1, out tan0, out tan1, out failure))
            {
                DA.SetData(0, tan0);
                DA.SetData(1, tan1);
            }
            else
            {
                // A failed solve is reported as a warning and leaves both outputs empty.
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, failure);
            }
        }


        public static bool SolveExteriorTangents(Circle circle0, Circle circle1, out Line tan0, out Line tan1, out string failure)
        {
            tan0 = Line.Unset;
            tan1 = Line.Unset;
            failure = null;

            // 1.创建世界坐标系中的参考圆以定义切线
            double R0 = circle0.Radius;
            double R1 = circle1.Radius;
            double d = circle0.Center.DistanceTo(circle1.Center);
            // d + R0 <= R1 means circle A lies within circle B, and inner touching is included;
            // intersecting circles still pass.
            if (d + R0 <= R1)
            {
                failure = "圆A包含圆B，不可能有外切线";
                return false;
            }

            // d + R1 <= R0 means circle B lies within circle A.
            if (d + R1 <= R0)
            {
                failure = "圆B包含圆A，不可能有外切线";
                return false;
            }

            // 建立圆来计算解
            Circle unit_circle0 = new Circle(Plane.WorldXY, R0);
            Circle unit_circle1 = new Circle(Plane.WorldXY, R1);
            unit_circle1.Center = new Point3d(d, 0.0, 0.0);

            //计算参考圆上的切线
            if (Math.Abs(R0 - R1) < 1e-9)
            {
                //两个圆相等。两个解是平行的
                tan0 = new Line(0.0, R0, 0.0, d, R1, 0.0);
                // With radii equal within 1e-9, the lines are y = R0 and y = -R0, running from x =
                // 0 to x = d.
                tan1 = new Line(0.0, -R0, 0.0, d, -R1, 0.0);
            }
            else if (R0 < R1)
            {
                // Here cos A0 = (R1 - R0) / d, and A0 is measured from the -x direction. Example:
                // R0 = 1, R1 = 3, d = 4 gives 0.5, so A0 = 60 degrees.
                double value = (R1 - R0) / d;
                // The containment check keeps R1 - R0 below d, so clamping only guards Acos
                // against rounding.
                if (value <= -1.0) { value = -1.0; }
                if (value >= 1.0) { value = 1.0; }
                double A0 = Math.Acos(value);

                // Exterior tangents meet both circles along parallel radii, so both points use the
                // same angle. The example gives 120 degrees, with (-0.5, 0.866) on A and (2.5,
                // 2.598) on B.
                tan0.From = unit_circle0.PointAt(Math.PI - A0);
                tan0.To = unit_circle1.PointAt(Math.PI - A0);

                // This is the mirror solution below the axis.
                tan1.From = unit_circle0.PointAt(Math.PI + A0);
                tan1.To = unit_circle1.PointAt(Math.PI + A0);
            }
            else // (R0 > R1)
            {
                // When A is larger, the radii lean toward +x instead, so the angle is A0 itself
                // with cos A0 = (R0 - R1) / d.
                double value = (R0 - R1) / d;
                if (value <= -1.0) { value = -1.0; }
                if (value >= 1.0) { value = 1.0; }
                double A0 = Math.Acos(value);

                tan0.From = unit_circle0.PointAt(A0);
                tan0.To = unit_circle1.PointAt(A0);

                tan1.From = unit_circle0.PointAt(-A0);
                tan1.To = unit_circle1.PointAt(-A0);
            }

            //2.将结果转换到所需的坐标系
            if (circle0.Plane != Plane.WorldXY)
            {
                // Maps world XY onto A's plane and takes the origin to A's center; it is skipped
                // when A's plane already is world XY.
                Transform basis = Transform.ChangeBasis(circle0.Plane, Plane.WorldXY);

                tan0.Transform(basis);
                tan1.Transform(basis);
            }

            //3.以圆为轴旋转结果直到到达原始点
            double x, y;
            // These are B's center coordinates in A's plane; their atan2 is how far +x must turn
            // about A's normal to point at B.
            circle0.Plane.ClosestParameter(circle1.Center, out x, out y);

            if (x != 0.0 || y != 0.0)
            {
                double angle = Math.Atan2(y, x);
                Transform xform = Transform.Rotation(angle, circle0.Normal, circle0.Center);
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
            get { return new Guid("{D6D68C93-D00F-4cd5-BA89-903C7F6BE64C}"); }
        }

        /// <summary>
        /// Gets the Bitmap icon for this component.
        /// </summary>
        protected override System.Drawing.Bitmap Icon
        {
            get { return CurveComponents.Properties.Resources.CircleTanTan_24x24; }
        }
    }
}
