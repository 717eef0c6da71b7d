/*
 * Draws a rectangle of given X and Y sizes centred on a plane's origin, optionally with rounded
 * corners, and outputs the curve and its length. SolveInstance validates the numbers, rejects
 * sizes within 1e-12 of zero and caps the radius at half the smaller size. It then builds a
 * polyline, a circle or a rounded PolyCurve around the world XY origin. A single change-of-basis
 * transform moves the result onto the input plane before its length is measured.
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
    public class Component_Rectangle_OBSOLETE : GH_Component
    {
        public Component_Rectangle_OBSOLETE()
            : base("矩形", "矩形", "在平面上创建矩形", "曲线", "Primitive")
        {
        }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddPlaneParameter("平面", "P", "矩形基准面", GH_ParamAccess.item, Plane.WorldXY);
            pManager.AddNumberParameter("X尺寸", "X", "平面X向上的矩形尺寸。", GH_ParamAccess.item, 3.0);
            pManager.AddNumberParameter("Y尺寸", "Y", "Dimensions of rectangle in plane y direction.", GH_ParamAccess.item, 0.5);
            // Unlike the other inputs, the radius is registered without a default value.
            pManager.AddNumberParameter("半径", "R", "矩形角圆角半径", GH_ParamAccess.item);
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("Rec", "R", "矩形", GH_ParamAccess.item);
            pManager.AddNumberParameter("长度", "L", "矩形曲线的长度", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            //Collect Data -------------------
            Plane plane = Plane.Unset;
            double X = double.NaN, Y = double.NaN, radius = double.NaN;
            if (!DA.GetData(0, ref plane))
                return;
            if (!DA.GetData(1, ref X))
                return;
            if (!DA.GetData(2, ref Y))
                return;
            if (!DA.GetData(3, ref radius))
                return;

            //Check Inputs
            if (!plane.IsValid)
                return;
            if (!RhinoMath.IsValidDouble(X))
                return;
            if (!RhinoMath.IsValidDouble(Y))
                return;
            if (!RhinoMath.IsValidDouble(radius))
                return;
            if (Math.Abs(X) < 1e-12 || Math.Abs(Y) < 1e-12)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "矩形对角线不能为零长度。");
                return;
            }

            //Limit radius
            double B = Math.Min(X, Y);
            // Example: X 3, Y 0.5 and radius 1 give radius 0.25, half of Y. The left and right
            // sides then lose their straight parts.
            radius = Math.Min(radius, 0.5 * B);

            //Convert to Local Space and Create Rectangle -------------------
            Curve rec = null;
            // A zero or negative radius gives sharp corners. A square whose radius is half its
            // side becomes a full circle about the origin.
            if (radius <= 0)
                rec = Rectangle(X, Y);
            else if (X == Y && radius == 0.5 * X)
                rec = new ArcCurve(new Circle(Plane.WorldXY, radius));
            else
                rec = RoundedRectangle(X, Y, radius);
            if (rec == null)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "矩形构造失败。");
                return;
            }

            //Output -------------------
            Transform transform = Transform.ChangeBasis(plane, Plane.WorldXY);
            // All three shapes are centred on the world XY origin, so this one transform places
            // whichever was built.
            rec.Transform(transform);

            DA.SetData(0, rec);
            DA.SetData(1, rec.GetLength());
        }

        /// <summary>
        /// Corners sit at plus and minus half of each size, and the last point repeats the first to
        /// close the polyline.
        /// </summary>
        private Curve Rectangle(double x, double y)
        {
            Polyline _rec = new Polyline();
            _rec.Add(-0.5 * x, -0.5 * y, 0);
            _rec.Add(+0.5 * x, -0.5 * y, 0);
            _rec.Add(+0.5 * x, +0.5 * y, 0);
            _rec.Add(-0.5 * x, +0.5 * y, 0);
            _rec.Add(-0.5 * x, -0.5 * y, 0);
            return new PolylineCurve(_rec);
        }
        /// <summary>
        /// After halving, x1 and x2 mark where the bottom and top edges stop, and y1 and y2 mark
        /// where the sides stop. For positive sizes, p1 to p8 walk counter-clockwise, and each arc
        /// starts tangent to the edge it leaves. An edge line is skipped when its ends coincide.
        /// Example: X 3, Y 1, radius 0.5 gives x1 -1, x2 1 and y1 = y2 = 0, so the side lines
        /// vanish. Arc a2 then runs from (1,-0.5,0) to (1.5,0,0).
        /// </summary>
        private Curve RoundedRectangle(double x, double y, double r)
        {
            // offset local plane ------------
            x *= 0.5;
            y *= 0.5;

            double x1 = -x + r, x2 = +x - r;
            double y1 = -y + r, y2 = +y - r;

            Point3d p1 = new Point3d(x1, -y, 0);
            Point3d p2 = new Point3d(x2, -y, 0);
            Point3d p3 = new Point3d(+x, y1, 0);
            Point3d p4 = new Point3d(+x, y2, 0);
            Point3d p5 = new Point3d(x2, +y, 0);
            Point3d p6 = new Point3d(x1, +y, 0);
            Point3d p7 = new Point3d(-x, y2, 0);
            Point3d p8 = new Point3d(-x, y1, 0);

            PolyCurve crv = new PolyCurve();
            if (x1 != x2) crv.Append(new Line(p1, p2));
            Arc a2 = new Arc(p2, new Vector3d(+1, 0, 0), p3);
            crv.Append(a2);

            if (y1 != y2) crv.Append(new Line(p3, p4));
            Arc a4 = new Arc(p4, new Vector3d(0, +1, 0), p5);
            crv.Append(a4);

            if (x1 != x2) crv.Append(new Line(p5, p6));
            Arc a6 = new Arc(p6, new Vector3d(-1, 0, 0), p7);
            crv.Append(a6);

            if (y1 != y2) crv.Append(new Line(p7, p8));
            Arc a8 = new Arc(p8, new Vector3d(0, -1, 0), p1);
            crv.Append(a8);
            return crv;
        }

        public override GH_Exposure Exposure
        {
            // Hidden exposure keeps the component off the toolbar panels.
            get {return GH_Exposure.hidden;}
        }

        /// <summary>
        /// Each component must have a unique Guid to identify it. 
        /// It is vital this Guid doesn't change otherwise old ghx files 
        /// that use the old ID will partially fail during loading.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{0CA0A214-396C-44ea-B22F-D3A1757C32D6}"); }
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
