/*
 * Splits a curve at a list of parameters and outputs the segments. The same class offers static
 * helpers that find where a curve crosses breps and test whether a segment lies inside a solid.
 * Compute drops parameters outside the curve domain before calling ShatterCurve. SolveInstance
 * queues Compute on a task in the pre-solve pass, then reads the result or computes directly in
 * the second pass. IntersectCurveBreps gathers sorted crossing parameters suited to ShatterCurve,
 * and IsSegmentInBrep classifies a resulting segment by its midpoint.
 */
using System;
using System.Threading.Tasks;
using System.Collections.Generic;
using Grasshopper.Kernel;
using Rhino.Geometry;
using Rhino.Geometry.Intersect;

namespace CurveComponents
{
    // Example: Shatter a curve into segments at the given parameters.
    public class Component_ShatterCurve : GH_TaskCapableComponent<Component_ShatterCurve.SolveResults>
    {
        public Component_ShatterCurve() : base("打碎", "Shatter", "将曲线打碎成分段。", "曲线", "分隔") { }
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter(   "曲线", "C", "要切割的曲线", GH_ParamAccess.item);
            pManager.AddNumberParameter(  "参数", "t", "分割处的参数", GH_ParamAccess.list);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter(  "分段", "S", "已打碎的剩余物", GH_ParamAccess.list);
        }

        private SolveResults Compute(Curve crv, List<double> ts)
        {
            // An empty parameter list produces no output at all rather than a copy of the curve.
            if (ts.Count == 0)
                return null;

            {
                double t0 = crv.Domain.Min;
                double t1 = crv.Domain.Max;
                // Bounds are inclusive, so a parameter equal to a domain end is kept, and the
                // passed-in list is filtered in place. Example: domain [0, 10] with ts {-1, 0, 4,
                // 12} leaves {0, 4}.
                ts.RemoveAll(d => d < t0 || d > t1);
            }

            Curve[] segments = ShatterCurve(crv, ts);
            // A split that gives null or nothing adds an error message, but a result holding that
            // array is still returned.
            if (segments == null || segments.Length == 0)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "曲线打碎失败");
            }

            return new SolveResults { Segments = segments };
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            if (InPreSolve)
            {
                Curve crv = null;
                List<double> ts = new List<double>();

                Task<SolveResults> t = null;
                if (DA.GetData(0, ref crv) && DA.GetDataList(1, ts))
                {
                    t = Task.Run(() => Compute(crv, ts), CancelToken);
                }
                // A slot is added on every iteration, null when an input is missing, so results
                // stay matched to their iterations.
                TaskList.Add(t);
                return;
            }

            if (!GetSolveResults(DA, out SolveResults res))
            {
                Curve crv = null;
                List<double> ts = new List<double>();
                if (!DA.GetData(0, ref crv)) { return; }
                if (!DA.GetDataList(1, ts)) { return; }

                res = Compute(crv, ts);
            }

            if (res != null)
            {
                DA.SetDataList(0, res.Segments);
            }
        }

        public override GH_Exposure Exposure => GH_Exposure.primary;
        public override Guid ComponentGuid => new Guid("{2AD2A4D4-3DE1-42f6-A4B8-F71835F35710}");
        protected override System.Drawing.Bitmap Icon => Properties.Resources.ShatterCurve_24x24;

        public static double[] IntersectCurveBrep(Curve crv, Brep brp)
        {
            // A null parameter array becomes an empty one, so callers can always read Length.
            Intersection.CurveBrep(crv, brp, DocumentTolerance(), DocumentAngleTolerance(), out double[] ts);

            if (ts == null)
                return new double[0];

            // Sorting ascending returns the parameters in order along the curve.
            Array.Sort(ts);
            return ts;
        }

        public static double[] IntersectCurveBreps(Curve crv, IEnumerable<Brep> breps)
        {
            return IntersectCurveBreps(crv, new List<Brep>(breps), false);
        }
        /// <summary>
        /// With usingTasks false or fewer than two breps, the breps are intersected one after
        /// another. Otherwise each brep gets its own task, and results are awaited in brep order.
        /// Either way, the non-empty arrays are concatenated into one array of size tSum and
        /// sorted; e.g. [0.2, 0.8] and [0.5] give [0.2, 0.5, 0.8]. Equal parameters from different
        /// breps are all kept.
        /// </summary>
        public static double[] IntersectCurveBreps(Curve crv, List<Brep> breps, bool usingTasks)
        {
            var tList = new List<double[]>();
            int tSum = 0;
            if (!usingTasks | breps.Count < 2)
            {
                foreach (var brp in breps)
                {
                    double[] ts = IntersectCurveBrep(crv, brp);
                    if (ts.Length != 0)
                    {
                        tList.Add(ts);
                        tSum += ts.Length;
                    }
                }
            }
            else
            {
                int count = breps.Count;
                Task<double[]>[] tasks = new Task<double[]>[count];
                for (int i = 0; i < count; i++)
                {
                    // Copying the brep into a local gives each lambda its own brep rather than
                    // capturing the shared loop index.
                    Brep b = breps[i];
                    tasks[i] = Task.Run(() =>
                    {
                        return IntersectCurveBrep(crv, b);
                    });
                }

                for (int i = 0; i < count; i++)
                {
                    // Result blocks until that task finishes.
                    var ts = tasks[i].Result;
                    if (ts.Length != 0)
                    {
                        tList.Add(ts);
                        tSum += ts.Length;
                    }
                }
            }

            var result = new double[tSum];
            int k = 0;
            foreach (var ts in tList)
            {
                Array.Copy(ts, 0, result, k, ts.Length);
                k += ts.Length;
            }
            Array.Sort(result);
            return result;
        }

        public static Curve[] ShatterCurve(Curve crv, IEnumerable<double> ts)
        {
            if (crv == null) { return new Curve[0]; }
            // A null parameter sequence yields a copy of the whole curve as the single segment.
            if (ts == null) { return new Curve[] { crv.DuplicateCurve() }; }
            Curve[] sgs = crv.Split(ts);
            return sgs;
        }

        public static bool IsSegmentInBrep(Curve crv, Brep brp)
        {
            if (crv == null) { return false; }
            if (brp == null) { return false; }
            // Only solids are tested; for an open brep the answer is false.
            if (!brp.IsSolid) { return false; }

            // The segment is judged by the point at the middle of its domain, which fits segments
            // already split at their brep crossings. With strictlyIn false, a midpoint on the
            // boundary within tolerance counts as inside.
            var m = crv.PointAt(crv.Domain.Mid);
            return brp.IsPointInside(m, DocumentTolerance(), false);
        }

        public static bool IsSegmentInBrep(Curve crv, List<Brep> brp)
        {
            if (crv == null) { return false; }
            if (brp == null) { return false; }

            // Returns true as soon as any brep in the list contains the segment's midpoint; an
            // empty list gives false.
            foreach (var b in brp)
            {
                if (IsSegmentInBrep(crv, b))
                    return true;
            }
            return false;
        }

        public class SolveResults
        {
            public Curve[] Segments { get; set; }
        }
    }
}
