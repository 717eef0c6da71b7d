/*
 * Fits a rectangle of a given width across a closed, planar, four-cornered polyline by brute-force
 * sampling. SolveInstance checks the room and passes it to SolveFit, which tries evenly spaced
 * offsets along the first edge. For each offset, CreateCorners builds four candidate corners from
 * PointAtDistance (sphere-to-edge hits) and PointAtSection (plane-to-edge hits). ValidateCorners
 * then scores how far the candidate is from a true rectangle. The lowest score becomes the output,
 * and nothing is output when no offset yields all four corners.
 */
using System;
using Grasshopper.Kernel;
using Rhino;
using Rhino.Geometry;
using Rhino.Geometry.Intersect;

// ReSharper disable once CheckNamespace
namespace CurveComponents
{
    public class ComponentTwoByFourJam : GH_Component
    {
        public ComponentTwoByFourJam()
          : base("窄木条塞进", "2x4 Jam", "将一个窄木条塞进一个空间", "曲线", "Primitive")
        {
        }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter("空间", "R", "有4个角的空间多重直线", GH_ParamAccess.item);
            pManager.AddNumberParameter("宽度", "W", "拟合矩形的宽度", GH_ParamAccess.item, 1.0);
            pManager.AddIntegerParameter("采样", "S", "要采取的样本数(更多样本=更好的解决方案)", GH_ParamAccess.item, 1000);
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddRectangleParameter("矩形", "R", "已拟合的矩形", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            Curve shape = null;
            double width = double.NaN;
            int samples = 0;

            if (!DA.GetData(0, ref shape)) return;
            if (!DA.GetData(1, ref width)) return;
            if (!DA.GetData(2, ref samples)) return;

            if (shape == null) return;
            // Fewer than 10 samples, including zero or negative input, are raised to 10, so the
            // search always tries at least 9 offsets.
            samples = Math.Max(samples, 10);

            Polyline room;
            // A curve that cannot be read as a polyline ends the solve without any runtime
            // message.
            if (!shape.TryGetPolyline(out room)) return;
            if (!room.IsClosed)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "空间必须是封闭的多重直线");
                return;
            }
            // A closed polyline repeats its first point at the end, so four corners means five
            // points.
            if (room.Count != 5)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "空间必须有四个角");
                return;
            }
            if (!shape.IsPlanar(1e-3))
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "空间必须是平面多重直线");
                return;
            }

            Rectangle3d rectangle;
            if (SolveFit(room, width, samples, out rectangle))
                DA.SetData(0, rectangle);
        }

        private static bool SolveFit(Polyline room, double width, int samples, out Rectangle3d rectangle)
        {
            Point3d[] bestout = null;
            double bestdx = Double.MaxValue;
            // Starting at 1 and stopping before samples keeps each offset strictly between 0 and
            // width. With samples 10 and width 1, the offsets are 0.1, 0.2 ... 0.9.
            for (int i = 1; i < samples; i++)
            {
                // Stagger a potential window along one edge
                double f = (double)i / samples;
                f *= width;
                Point3d[] corners = CreateCorners(room, width, f);

                // Validate resulting window
                if (corners != null)
                {
                    double dx = ValidateCorners(corners, width);
                    // The strict comparison keeps the earliest candidate when scores tie.
                    if (dx < bestdx)
                    {
                        bestdx = dx;
                        bestout = corners;
                    }
                }
            }

            // No valid solutions found
            if (bestout == null)
            {
                rectangle = Rectangle3d.Unset;
                return false;
            }

            // Construct window
            rectangle = new Rectangle3d(new Plane(bestout[0], bestout[1], bestout[3]), bestout[0], bestout[2]);
            return true;
        }

        /// <summary>
        /// Corners come back in order pt0 on edge 0, pt1 on edge 1, pt2 on edge 2 and pt3 on edge
        /// 3. A null return means one of the four constructions missed its edge.
        /// </summary>
        private static Point3d[] CreateCorners(Polyline room, double width, double offset)
        {
            Line[] edges = { room.SegmentAt(0), room.SegmentAt(1), room.SegmentAt(2), room.SegmentAt(3) };

            Point3d pt0 = PointAtDistance(room[0], offset, edges[0]);
            if (!pt0.IsValid) return null;

            // pt3 is the point on edge 3 exactly width away from pt0, which makes pt0-pt3 the
            // short side of the candidate.
            Point3d pt3 = PointAtDistance(pt0, width, edges[3]);
            if (!pt3.IsValid) return null;

            // pt1 and pt2 lie where edges 1 and 2 cross planes through pt0 and pt3 that are
            // perpendicular to the short side, so both long sides run square to it. The parameter
            // from LinePlane is not limited to 0..1, so these points can sit on an edge's
            // extension.
            Point3d pt1 = PointAtSection(pt0, pt0 - pt3, edges[1]);
            if (!pt1.IsValid) return null;

            Point3d pt2 = PointAtSection(pt3, pt0 - pt3, edges[2]);
            if (!pt2.IsValid) return null;

            return new[] { pt0, pt1, pt2, pt3 };
        }

        /// <summary>
        /// Intersects a sphere of the given radius around from with the infinite line through to.
        /// It keeps the first hit whose parameter lies in 0..1, meaning on the segment itself, and
        /// returns Point3d.Unset when neither hit is on the segment.
        /// </summary>
        private static Point3d PointAtDistance(Point3d from, double distance, Line to)
        {
            Sphere s = new Sphere(from, distance);
            Point3d a, b;

            LineSphereIntersection ls = Intersection.LineSphere(to, s, out a, out b);
            if (ls == LineSphereIntersection.None)
                return Point3d.Unset;

            double ta = to.ClosestParameter(a);
            if (ta >= 0 && ta <= 1)
                return a;

            double tb = to.ClosestParameter(b);
            if (tb >= 0 && tb <= 1)
                return b;

            return Point3d.Unset;
        }

        private static Point3d PointAtSection(Point3d from, Vector3d normal, Line to)
        {
            Plane plane = new Plane(from, normal);
            double t;
            if (!Intersection.LinePlane(to, plane, out t))
                return Point3d.Unset;

            return to.PointAt(t);
        }

        /// <summary>
        /// Lower is better and 0 is a perfect fit. The far side's deviation from width is weighted
        /// ten times, plus the length difference of the two long sides. Example: a far side of 1.05
        /// for width 1 and long sides of 4.0 and 3.98 give 0.05*10 + 0.02 = 0.52.
        /// </summary>
        private static double ValidateCorners(Point3d[] corners, double width)
        {
            double result = 0;

            result += Math.Abs(width - corners[1].DistanceTo(corners[2]));
            result *= 10;

            result += Math.Abs(corners[0].DistanceTo(corners[1]) - corners[3].DistanceTo(corners[2]));

            return result;
        }

        public override GH_Exposure Exposure => GH_Exposure.hidden;
        protected override System.Drawing.Bitmap Icon => Properties.Resources.TwoByFourJam_24x24;

        public override Guid ComponentGuid => new Guid("{C21E7BD5-B1F2-4448-AC56-206F98F90AA7}");
    }
}
