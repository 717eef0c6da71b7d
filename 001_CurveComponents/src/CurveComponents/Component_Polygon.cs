/*
 * Builds a regular polygon, optionally with filleted corners, on a chosen plane and reports its
 * length. SolveInstance checks the inputs, then RoundedPolygon builds the outline in world XY,
 * centered on the origin with its first vertex on the X axis. A change-of-basis transform maps the
 * outline onto the input plane before its length is measured.
 */
using System;
using Grasshopper.Kernel;
using Rhino.Geometry;
using Rhino;

// ReSharper disable once CheckNamespace
namespace CurveComponents
{
    public class Component_Polygon : GH_Component
    {
        public Component_Polygon()
          : base("多边形", "多边形", "用可选的圆边创建多边形。", "曲线", "Primitive")
        {
        }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddPlaneParameter("平面", "P", "多边形基准面", GH_ParamAccess.item, Plane.WorldXY);
            pManager.AddNumberParameter("半径", "R", "多边形半径(从中心到尖端的距离)。", GH_ParamAccess.item, 3);
            pManager.AddIntegerParameter("分段", "S", "分段数", GH_ParamAccess.item, 6);
            pManager.AddNumberParameter("倒圆角半径", "Rf", "多边形角的倒圆角半径", GH_ParamAccess.item, 0);
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("多边形", "P", "多边形", GH_ParamAccess.item);
            pManager.AddNumberParameter("长度", "L", "多边形曲线的长度", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            Plane plane = Plane.Unset;
            double span = double.NaN;
            int sides = 0;
            double fillet = double.NaN;

            if (!DA.GetData(0, ref plane)) return;
            if (!DA.GetData(1, ref span)) return;
            if (!DA.GetData(2, ref sides)) return;
            if (!DA.GetData(3, ref fillet)) return;

            if (!plane.IsValid)
                return;
            if (!RhinoMath.IsValidDouble(span))
                return;
            if (!RhinoMath.IsValidDouble(fillet))
                return;
            if (sides < 3)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "多边形必须最少有3边");
                return;
            }
            // Only a near-zero radius is rejected; a negative radius passes this check.
            if (Math.Abs(span) < RhinoMath.ZeroTolerance)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "多边形半径不能为0");
                return;
            }

            Curve curve = RoundedPolygon(span, sides, fillet);
            if (curve == null)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "矩形构造失败");
                return;
            }

            // ChangeBasis(plane, WorldXY) maps world XY coordinates into the plane's frame, so the
            // origin-centered outline lands centered on the plane origin.
            var U = Transform.ChangeBasis(plane, Plane.WorldXY);
            curve.Transform(U);

            double length = curve.GetLength();
            DA.SetData(0, curve);
            DA.SetData(1, length);
        }

        // Create rounded polygon with a given span, number of sides and a
        // desired corner radius.
        private static Curve RoundedPolygon(double span, int sides, double r)
        {
            // Logistics
            int facets = sides;
            // theta is both the angle between neighbouring vertices and the turn at each corner,
            // and side is the chord between neighbouring vertices. Example: 6 sides with span 3
            // give theta 60 degrees and side 2*3*sin(30°) = 3.
            double theta = (2 * Math.PI) / facets;
            double side = 2 * span * Math.Sin(0.5 * theta);
            // setback is how far each fillet's tangent points sit from the corner along the edges,
            // r*tan(theta/2); for the hexagon above with r 1 it is about 0.577. Clamping it to
            // half the side stops fillets from opposite ends of an edge overlapping, but it also
            // makes the real arc radius smaller than r when r is too large.
            double setback = Math.Tan(0.5 * theta) * r;
            setback = Math.Max(setback, 0); // Safety
            setback = Math.Min(setback, 0.5 * side); // Safety

            // Establish result
            PolyCurve result = new PolyCurve();
            // The angle is a double stepped by theta, so rounding can accumulate. Stopping a tenth
            // of theta short of a full turn keeps the iteration count at sides instead of adding
            // an extra one.
            for (double i = 0; i < 2 * Math.PI - (0.1 * theta); i += theta)
            {
                // Summarize previous, current and transitory points
                Point3d pa = new Point3d(span * Math.Cos(i + 0 * theta), span * Math.Sin(i + 0 * theta), 0);
                Point3d pb = new Point3d(span * Math.Cos(i + 1 * theta), span * Math.Sin(i + 1 * theta), 0);

                // Straight edge segment
                if (r <= 0)
                {
                    // Without fillets, each iteration adds one straight edge from vertex pa to
                    // vertex pb.
                    result.Append((new Line(pa, pb)));
                    continue;
                }

                // Get next polygon point
                Point3d pc = new Point3d(span * Math.Cos(i + 2 * theta), span * Math.Sin(i + 2 * theta), 0);

                // Circular section from angular setback
                Vector3d a = pb - pa;
                Vector3d b = pc - pb;
                a.Unitize();
                b.Unitize();
                // Each step adds the trimmed edge from start to middle and the corner arc at pb
                // from middle to end. end equals the next iteration's start, so the pieces join
                // into a closed outline.
                Point3d start = pa + a * setback;
                Point3d middle = pb - a * setback;
                Point3d end = pb + b * setback;

                // When setback equals half the side, start and middle coincide and the zero-length
                // line is skipped, leaving only arcs.
                if (start.DistanceTo(middle) > 0)
                    result.Append(new Line(start, middle));
                // The arc starts tangent to the current edge direction a, and because the setback
                // is equal on both edges it meets the next edge tangentially at end.
                Arc arcular = new Arc(middle, a, end);
                result.Append(arcular);
            }

            // Return result
            return result;
        }

        /// <summary>
        /// Provides an Icon for every component that will be visible in the User Interface.
        /// Icons need to be 24x24 pixels.
        /// </summary>
        protected override System.Drawing.Bitmap Icon => Properties.Resources.Polygon_24x24;

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid => new Guid("{845527A6-5CEA-4ae9-A667-96AE1667A4E8}");
        public override GH_Exposure Exposure => GH_Exposure.quarternary | GH_Exposure.obscure;
    }
}
