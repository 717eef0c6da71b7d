/*
 * Draws a rectangle on a plane from X and Y intervals, optionally with rounded corners, and
 * outputs the shape and its length. SolveInstance validates the inputs, orders the intervals and
 * caps the radius at half the shorter side. It then picks a sharp Rectangle3d, a circle, or a
 * rounded PolyCurve from RoundedRectangle. The rounded curve is built on world XY and then
 * transformed onto the plane.
 */
using System;
using System.Linq;

using System.Drawing;
using CurveComponents.Properties;

using Grasshopper.Kernel;
using Rhino.Geometry;
using Grasshopper.Kernel.Types;
using Rhino.Collections;
using Rhino;

namespace CurveComponents
{
    public class Component_Rectangle : GH_Component
    {
        public Component_Rectangle()
            : base("矩形", "矩形", "在平面上创建矩形", "曲线", "Primitive")
        {
        }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddPlaneParameter("平面", "P", "矩形基准面", GH_ParamAccess.item, Plane.WorldXY);
            pManager.AddIntervalParameter("X尺寸", "X", "平面X向上的矩形尺寸。", GH_ParamAccess.item, new Interval(-1.0, +1.0));
            pManager.AddIntervalParameter("Y尺寸", "Y", "平面Y向上的矩形尺寸。", GH_ParamAccess.item, new Interval(-2.0, +2.0));
            pManager.AddNumberParameter("半径", "R", "矩形角圆角半径", GH_ParamAccess.item, 0.0);
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            // The output is generic because the result may be a GH_Rectangle, a GH_Circle or a
            // plain curve.
            pManager.AddGenericParameter("矩形", "R", "矩形", GH_ParamAccess.item);
            pManager.AddNumberParameter("长度", "L", "矩形曲线的长度", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            //Collect Data -------------------
            Plane plane = Plane.Unset;
            Interval xsize = Interval.Unset, ysize = Interval.Unset;
            double radius = double.NaN;
            if (!DA.GetData(0, ref plane)) return;
            if (!DA.GetData(1, ref xsize)) return;
            if (!DA.GetData(2, ref ysize)) return;
            if (!DA.GetData(3, ref radius)) return;

            //Check Inputs
            if (!plane.IsValid) return;
            if (!xsize.IsValid) return;
            if (!ysize.IsValid) return;
            if (!RhinoMath.IsValidDouble(radius)) return;
            // MakeIncreasing flips reversed intervals, so Length is non-negative and Min lies
            // below Max. For example, (2,-2) becomes (-2,2).
            xsize.MakeIncreasing();
            ysize.MakeIncreasing();

            //Limit radius
            double B = Math.Min(xsize.Length, ysize.Length);
            // This cap lets opposite corner arcs meet at most. With X (-1,1) and Y (-2,2), B is 2,
            // so any radius above 1 becomes 1.
            radius = Math.Min(radius, 0.5 * B);

            //Convert to Local Space and Create Rectangle -------------------
            if (radius <= 0)
            {
                // A zero or negative radius means sharp corners.
                Rectangle3d rectangle = new Rectangle3d(plane, xsize, ysize);
                DA.SetData(0, new GH_Rectangle(rectangle));
                DA.SetData(1, rectangle.Circumference);
            }
            else if (xsize.Length == ysize.Length && radius == 0.5 * xsize.Length)
            {
                // When a square's capped radius equals half its side, no straight edge remains. A
                // true circle centred on the interval midpoints is output instead.
                Circle circle = new Circle(new Plane(plane.PointAt(xsize.Mid, ysize.Mid), plane.XAxis, plane.YAxis), radius);
                DA.SetData(0, new GH_Circle(circle));
                DA.SetData(1, circle.Circumference);
            }
            else
            {
                Curve rectangle = RoundedRectangle(xsize, ysize, radius);
                if (rectangle == null)
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "矩形构造失败。");
                    return;
                }
                // RoundedRectangle works in world XY. The change-of-basis transform between the
                // input plane and world XY places the curve before its length is measured.
                Transform orientation = Transform.ChangeBasis(plane, Plane.WorldXY);
                rectangle.Transform(orientation);
                double length = rectangle.GetLength();
                DA.SetData(0, rectangle);
                DA.SetData(1, length);
            }
        }

        /// <summary>
        /// Corners 0 to 3 run counter-clockwise from (min X, min Y). Each corner gets a quarter arc
        /// that starts tangent to the incoming edge, from one radius before the corner to one
        /// radius after it. An edge line is added only when its side is longer than two radii.
        /// Example: X (0,4), Y (0,2), radius 1 yields the line (1,0)-(3,0), then the arc
        /// (3,0)-(4,1), and no vertical lines.
        /// </summary>
        private Curve RoundedRectangle(Interval xSize, Interval ySize, double radius)
        {
            Rectangle3d rectangle = new Rectangle3d(Plane.WorldXY, xSize, ySize);
            Point3d p1 = rectangle.Corner(0);
            Point3d p2 = rectangle.Corner(1);
            Point3d p3 = rectangle.Corner(2);
            Point3d p4 = rectangle.Corner(3);

            Vector3d rx = Vector3d.XAxis * radius;
            Vector3d ry = Vector3d.YAxis * radius;

            PolyCurve crv = new PolyCurve();
            if (xSize.Length > 2.0 * radius) crv.Append(new Line(p1 + rx, p2 - rx));
            crv.Append(new Arc(p2 - rx, Vector3d.XAxis, p2 + ry));
            if (ySize.Length > 2.0 * radius) crv.Append(new Line(p2 + ry, p3 - ry));
            crv.Append(new Arc(p3 - ry, Vector3d.YAxis, p3 - rx));
            if (xSize.Length > 2.0 * radius) crv.Append(new Line(p3 - rx, p4 + rx));
            crv.Append(new Arc(p4 + rx, -Vector3d.XAxis, p4 - ry));
            if (ySize.Length > 2.0 * radius) crv.Append(new Line(p4 - ry, p1 + ry));
            crv.Append(new Arc(p1 + ry, -Vector3d.YAxis, p1 + rx));
            return crv;
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.quarternary | GH_Exposure.obscure; }
        }

        /// <summary>
        /// Each component must have a unique Guid to identify it. 
        /// It is vital this Guid doesn't change otherwise old ghx files 
        /// that use the old ID will partially fail during loading.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{D93100B6-D50B-40b2-831A-814659DC38E3}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get
            {
                return Resources.Rectangle_24x24;
            }
        }
    }
}
