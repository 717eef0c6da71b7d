/*
 * Builds a rectangle on a plane from two opposite corner points, optionally with rounded corners,
 * and reports its length. Both points are projected to plane coordinates to give x and y
 * intervals, and the corner radius is clamped to fit. The output is a sharp rectangle, a full
 * circle, or a rounded outline that RoundedRectangle builds in world XY and that is then mapped
 * onto the plane. The output parameter is generic because these three cases produce different
 * types.
 */
using System;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino;
using Rhino.Geometry;

// ReSharper disable once CheckNamespace
namespace CurveComponents
{
    public class Component_Rectangle2Pt : GH_Component
    {
        public Component_Rectangle2Pt()
          : base("矩形2点", "Rec 2Pt", "从基准面和两点创建矩形", "曲线", "Primitive")
        {
        }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddPlaneParameter("平面", "P", "矩形基准面", GH_ParamAccess.item, Plane.WorldXY);
            pManager.AddPointParameter("点A", "A", "第一个角", GH_ParamAccess.item, new Point3d(0, 0, 0));
            pManager.AddPointParameter("点B", "B", "第二个角", GH_ParamAccess.item, new Point3d(10, 5, 0));
            pManager.AddNumberParameter("半径", "R", "矩形角圆角半径", GH_ParamAccess.item, 0.0);
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddGenericParameter("矩形", "R", "由P、A和B定义的矩形", GH_ParamAccess.item);
            pManager.AddNumberParameter("长度", "L", "矩形曲线的长度", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            Plane plane = Plane.Unset;
            Point3d pointA = Point3d.Unset;
            Point3d pointB = Point3d.Unset;
            double radius = double.NaN;

            if (!DA.GetData(0, ref plane)) return;
            if (!DA.GetData(1, ref pointA)) return;
            if (!DA.GetData(2, ref pointB)) return;
            if (!DA.GetData(3, ref radius)) return;

            if (!plane.IsValid)
                return;
            if (!pointA.IsValid)
                return;
            if (!pointB.IsValid)
                return;
            if (!RhinoMath.IsValidDouble(radius))
                return;

            double xa, ya;
            // Points off the plane are projected onto it; only their plane X and Y coordinates are
            // used.
            if (!plane.ClosestParameter(pointA, out xa, out ya))
                return;

            double xb, yb;
            if (!plane.ClosestParameter(pointB, out xb, out yb))
                return;


            Interval x = new Interval(xa, xb);
            Interval y = new Interval(ya, yb);

            // Corners may be given in either order. Making the intervals increasing keeps their
            // lengths positive and gives RoundedRectangle its minimum-to-maximum bounds.
            x.MakeIncreasing();
            y.MakeIncreasing();

            double length = Math.Min(x.Length, y.Length);
            // The radius may not exceed half the shorter side. Example: A (0,0), B (10,5) and
            // radius 4 give sides 10 and 5, so the radius becomes 2.5. Coincident A and B force
            // the radius to 0.
            radius = Math.Min(radius, 0.5 * length);

            // A zero or negative radius yields a sharp rectangle.
            if (radius <= 0)
            {
                Rectangle3d rectangle = new Rectangle3d(plane, x, y);
                DA.SetData(0, new GH_Rectangle(rectangle));
                DA.SetData(1, rectangle.Circumference);
                return;
            }

            // Degenerate case: create a full circle
            if (x.Length == y.Length && radius == 0.5 * x.Length)
            {
                // For a square whose radius was clamped to exactly half its side, the four arcs
                // would form a circle, so a true circle is output at the rectangle's center using
                // the plane's axes.
                Circle circle = new Circle(new Plane(plane.PointAt(x.Mid, y.Mid), plane.XAxis, plane.YAxis), radius);
                DA.SetData(0, new GH_Circle(circle));
                DA.SetData(1, circle.Circumference);
                return;
            }

            // RoundedRectangle works in world XY with the plane coordinates themselves, so the
            // change of basis below places it correctly on the plane.
            Curve curve = RoundedRectangle(x, y, radius);
            if (curve == null)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "矩形构造失败。");
                return;
            }

            var U = Transform.ChangeBasis(plane, Plane.WorldXY);
            curve.Transform(U);

            double curveLength = curve.GetLength();
            DA.SetData(0, curve);
            DA.SetData(1, curveLength);
        }

        /// <summary>
        /// Traces the outline counterclockwise starting on the bottom edge, with corners a, b, c, d
        /// at (xmin,ymin), (xmax,ymin), (xmax,ymax), (xmin,ymax). Each corner gets a quarter arc
        /// from the point r before it to the point r after it, tangent to the incoming edge. Each
        /// arc ends where the next edge begins, so the PolyCurve closes back at a + x.
        /// </summary>
        Curve RoundedRectangle(Interval x_size, Interval y_size, double r)
        {
            // Make a sharp rectangle
            var rec = new Rectangle3d(Plane.WorldXY, x_size, y_size);

            // Quick short names for corners
            Point3d a = rec.Corner(0);
            Point3d b = rec.Corner(1);
            Point3d c = rec.Corner(2);
            Point3d d = rec.Corner(3);

            // Quick short names for X and Y offset vectors
            Vector3d x = Vector3d.XAxis * r;
            // x and y are offsets of length r along the world axes, used to step from each corner
            // to its arc ends. An edge whose side is not longer than 2r gets no straight line. For
            // the 10 by 5 example with r 2.5, only the bottom and top lines remain and the short
            // ends become semicircles.
            Vector3d y = Vector3d.YAxis * r;

            // The round rectangle
            var rectangle = new PolyCurve();

            // Bottom edge and corner arc
            if (x_size.Length > (2 * r)) rectangle.Append(new Line(a + x, b - x));
            rectangle.Append(new Arc(b - x, Vector3d.XAxis, b + y));

            // Right edge and corner arc
            if (y_size.Length > (2 * r)) rectangle.Append(new Line(b + y, c - y));
            rectangle.Append(new Arc(c - y, Vector3d.YAxis, c - x));

            // Top edge and corner arc
            if (x_size.Length > (2 * r)) rectangle.Append(new Line(c - x, d + x));
            rectangle.Append(new Arc(d + x, -Vector3d.XAxis, d - y));

            // Left edge and corner arc
            if (y_size.Length > (2 * r)) rectangle.Append(new Line(d - y, a + y));
            rectangle.Append(new Arc(a + y, -Vector3d.YAxis, a + x));

            return rectangle;
        }

        /// <summary>
        /// Provides an Icon for every component that will be visible in the User Interface.
        /// Icons need to be 24x24 pixels.
        /// </summary>
        protected override System.Drawing.Bitmap Icon => Properties.Resources.Rectangle2Pt_24x24;

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid => new Guid("{575660B1-8C79-4b8d-9222-7AB4A6DDB359}");
        public override GH_Exposure Exposure => GH_Exposure.quarternary | GH_Exposure.obscure;
    }
}
