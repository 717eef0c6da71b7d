/*
 * Intersects one curve with one plane per solution and outputs the intersection points, their
 * curve parameters and their plane uv coordinates as three index-aligned lists. SolveInstance runs
 * twice per iteration under the task-capable scheme. In the pre-solve pass it reads the inputs and
 * queues Compute on a background task. In the second pass it collects that task's SolveResults or,
 * if none is available, calls Compute directly. AreParametersOnSeam lets Compute drop a duplicate
 * hit reported at both ends of a closed curve's domain.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

using Grasshopper.Kernel;

using Rhino.Geometry;
using Rhino.Geometry.Intersect;

namespace CurveComponents
{
    // Example: Perform multiple curve-plane intersections.
    public class Component_CurvePlaneIntersection : GH_TaskCapableComponent<Component_CurvePlaneIntersection.SolveResults>
    {
        public Component_CurvePlaneIntersection() : base("曲线|平面", "PCX", "解算曲线和平面的交叉结果", "Intersect", "Mathematical") { }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter(   "曲线", "C", "基准曲线", GH_ParamAccess.item);
            pManager.AddPlaneParameter(   "平面", "P", "交叉平面", GH_ParamAccess.item);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddPointParameter("点", "P", "相交结果", GH_ParamAccess.list);
            pManager.AddNumberParameter("参数C", "t", "曲线上的参数{t}", GH_ParamAccess.list);
            // The uv output is hidden from preview because its points hold plane parameters (u, v,
            // 0), not world positions.
            pManager.AddPointParameter("参数P", "uv", "平面上的参数{uv}", GH_ParamAccess.list);
            pManager.HideParameter(2);
        }

        private SolveResults Compute(Curve crv, Plane plane)
        {
            // A null result or no hits returns null, which makes SolveInstance leave all three
            // outputs unset.
            CurveIntersections cxs = Intersection.CurvePlane(crv, plane, DocumentTolerance());
            if (cxs == null)
                return null;

            if (cxs.Count == 0)
                return null;

            List<double> param = new List<double>(cxs.Count);
            List<Point3d> points = new List<Point3d>(cxs.Count);
            List<Point3d> uvs = new List<Point3d>(cxs.Count);

            for (int i = 0; i < cxs.Count; i++)
            {
                // Every event is kept except the last one when it and the first both lie on the
                // seam of a closed curve. For example, a circle with domain [0, 2π] crossed by a
                // plane through its seam may report t = 0, π and 2π; the 2π event is dropped,
                // leaving two points.
                if (i == 0 || i != cxs.Count - 1 || !AreParametersOnSeam(crv, cxs[0].ParameterA, cxs[i].ParameterA))
                {
                    double u, v;
                    plane.ClosestParameter(cxs[i].PointB, out u, out v);

                    param.Add(cxs[i].ParameterA);
                    points.Add(cxs[i].PointA);
                    uvs.Add(new Point3d(u, v, 0.0));

                    // An overlap adds a second entry for its end, so one event can add two items
                    // to each list. The uv for that entry is taken from the plane-side point
                    // PointB2.
                    if (cxs[i].IsOverlap)
                    {
                        plane.ClosestParameter(cxs[i].PointB2, out u, out v);

                        param.Add(cxs[i].OverlapA.T1);
                        points.Add(cxs[i].PointA2);
                        uvs.Add(new Point3d(u, v, 0.0));
                    }
                }
            }

            return new SolveResults { Points = points, Params = param, Uvs = uvs };
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            if (InPreSolve)
            {
                Curve crv = null;
                Plane plane = Plane.Unset;

                Task<SolveResults> t = null;
                if (DA.GetData(0, ref crv) && DA.GetData(1, ref plane))
                {
                    // The lambda captures this iteration's inputs, and the task observes the
                    // component's cancel token.
                    t = Task.Run(() => Compute(crv, plane), CancelToken);
                }
                // A task slot is added on every iteration, null when inputs are missing, so
                // results stay matched to their iterations.
                TaskList.Add(t);
                return;
            }

            // Falls back to a synchronous Compute when no queued result exists for this iteration.
            if (!GetSolveResults(DA, out SolveResults res))
            {
                Curve crv = null;
                Plane plane = Plane.Unset;
                if (!DA.GetData(0, ref crv)) { return; }
                if (!DA.GetData(1, ref plane)) { return; }

                res = Compute(crv, plane);
            }

            if (res != null)
            {
                DA.SetDataList(0, res.Points);
                DA.SetDataList(1, res.Params);
                DA.SetDataList(2, res.Uvs);
            }
        }

        /// <summary>
        /// True only for a closed curve whose two parameters both lie within 1e-12 of either domain
        /// end, e.g. t0 = 0 and t1 = 2π on a circle's [0, 2π] domain.
        /// </summary>
        public static bool AreParametersOnSeam(Curve curve, double t0, double t1)
        {
            if (!curve.IsClosed)
                return false;

            var d = curve.Domain;
            double t0SeamDistance = Math.Min(Math.Abs(d.T0 - t0), Math.Abs(d.T1 - t0));
            double t1SeamDistance = Math.Min(Math.Abs(d.T0 - t1), Math.Abs(d.T1 - t1));

            const double epsilon = 1.0e-12;
            if (t0SeamDistance > epsilon) { return false; }
            if (t1SeamDistance > epsilon) { return false; }
            return true;
        }

        public override GH_Exposure Exposure => GH_Exposure.secondary;
        public override Guid ComponentGuid => new Guid("{B7C12ED1-B09A-4e15-996F-3FA9F3F16B1C}");
        protected override System.Drawing.Bitmap Icon => Properties.Resources.CurvePlaneIntersection_24x24;

        public class SolveResults
        {
            public List<double> Params { get; set; }
            public List<Point3d> Points { get; set; }
            public List<Point3d> Uvs { get; set; }
        }
    }
}
