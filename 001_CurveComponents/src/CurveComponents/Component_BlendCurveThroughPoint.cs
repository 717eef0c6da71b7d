/*
 * Searches for one bulge factor, applied at both ends, whose blend from the end of curve A to the
 * start of curve B passes as close as possible to point P. Each round, SampleBlendRange tries 15
 * factors across the current interval and narrows the interval around the best one, while
 * SolveInstance keeps the best factor over all rounds. The search starts on [0, 2]; whenever the
 * interval collapses it moves on to [2, 5], [5, 10], [10, 50] and [50, 100] before giving up. It
 * stops early once the closest approach falls under 1% of the document tolerance.
 */
using System;

using Grasshopper.Kernel;
using Rhino.Geometry;
using Grasshopper.Kernel.Parameters;

namespace CurveComponents
{
    public class Component_BlendCurveThroughPoint : GH_Component
    {
        public Component_BlendCurveThroughPoint()
          : base("混接曲线点", "BlendCPt",
              "于两曲线间创建经过一点的混接曲线",
              "曲线", "Spline")
        { }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线A", "A", "要混接的第一条曲线", GH_ParamAccess.item);
            pManager.AddCurveParameter("曲线B", "B", "要混接的第二条曲线", GH_ParamAccess.item);
            pManager.AddPointParameter("点", "P", "混接曲线经过的点", GH_ParamAccess.item);
            pManager.AddIntegerParameter("连续性", "C", "混接的连续性(1=相切,2=曲率)", GH_ParamAccess.item, 2);

            var cont = pManager[3] as Param_Integer;
            if (cont != null)
            {
                cont.AddNamedValue("相切", 1);
                cont.AddNamedValue("曲率", 2);
            }
        }

        /// <summary>
        /// Number of factors tried per round, and the size of the sample array in SampleBlendRange.
        /// </summary>
        const int SampleDensity = 15;

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("混接", "B", "将A终点连接到B起点并完美与P重合的混接曲线", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess da)
        {
            Curve A = null;
            Curve B = null;
            Point3d Pt = Point3d.Unset;
            int cont = (int)BlendContinuity.Curvature;

            if (!da.GetData(0, ref A)) return;
            if (!da.GetData(1, ref B)) return;
            if (!da.GetData(2, ref Pt)) return;
            if (!da.GetData(3, ref cont)) return;

            if (!Pt.IsValid)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "无效点");
                return;
            }

            // Position is not accepted here, so values below 1 become tangency and values above 2
            // become curvature.
            if (cont < (int)BlendContinuity.Tangency)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无效的连续性，已假设为相切");
                cont = (int)BlendContinuity.Tangency;
            }
            else if (cont > (int)BlendContinuity.Curvature)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无效的连续性，已假设为曲率");
                cont = (int)BlendContinuity.Curvature;
            }

            // After clamping only 1 or 2 remain, so anything other than tangency is curvature.
            BlendContinuity bc = BlendContinuity.Curvature;
            if (cont == (int)BlendContinuity.Tangency) bc = BlendContinuity.Tangency;

            // bestFactor stays NaN until some sample produces a blend whose distance to the point
            // can be measured.
            double bestFactor = double.NaN;
            double bestError = Double.MaxValue;
            // For example, a document tolerance of 0.01 gives a fit tolerance of 0.0001.
            double tolerance = 0.01 * GH_Component.DocumentTolerance();

            Interval factorRange = new Interval(0, 2);
            int expansionIterations = 0;
            bool fitted = false;
            bool exhausted = false;

            while (!exhausted)
            {
                double minFactor, minDev;
                // factorRange is narrowed in place by the call, so each pass searches inside the
                // previous bracket.
                SampleBlendRange(A, B, bc, Pt, ref factorRange, out minFactor, out minDev);

                // Got a new best?
                if (minDev < bestError)
                {
                    bestError = minDev;
                    bestFactor = minFactor;
                }

                // Have we converged on a good fit?
                if (bestError < tolerance)
                {
                    fitted = true;
                    break;
                }

                // If the interval is too small, expand and run the numbers again.
                if (factorRange.Length < 1e-12)
                {
                    // A bracket from the middle keeps two of the 15 sample steps, so the interval
                    // shrinks by a factor of 7.5 per round; from [0, 2] it takes about 15 rounds
                    // to fall below 1e-12. The best result so far survives each jump to the next
                    // interval, and the fifth collapse ends the search.
                    expansionIterations++;
                    switch (expansionIterations)
                    {
                        case 1: factorRange = new Interval(2, 5); break;
                        case 2: factorRange = new Interval(5, 10); break;
                        case 3: factorRange = new Interval(10, 50); break;
                        case 4: factorRange = new Interval(50, 100); break;
                        default: exhausted = true; break;
                    }
                }
            }

            // The warning does not stop output; the blend from the closest factor found is still
            // produced.
            if (!fitted)
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "混接无法被适应到点。");

            //return the best-fit blend.
            var crv = Curve.CreateBlendCurve(A, B, bc, bestFactor, bestFactor);
            da.SetData(0, crv);
        }

        /// <summary>
        /// Samples blends at evenly spaced factors of range and measures the distance from target
        /// to the nearest point of each. It reports the closest factor and its distance, and
        /// replaces range with a bracket around that sample.
        /// </summary>
        private bool SampleBlendRange(Curve A, Curve B, BlendContinuity c, Point3d target, ref Interval range, out double minFactor, out double minDeviation)
        {
            double[] f = new double[SampleDensity];

            minFactor = range.Mid;
            minDeviation = Double.MaxValue;
            int minIndex = -1;

            for (int i = 0; i < SampleDensity; i++)
            {
                // i / 15 places the samples at T0 plus i fifteenths of the length, so the last one
                // sits one step short of T1; on [0, 2] the samples are 0, 0.133, ..., 1.867.
                f[i] = range.ParameterAt((double)i / ((double)SampleDensity));
                Curve blend = Curve.CreateBlendCurve(A, B, c, f[i], f[i]);

                // Factors that give no blend or no closest point are skipped; if none succeed,
                // minDeviation stays at Double.MaxValue and minIndex at -1.
                if (blend == null) continue;

                double t;
                if (!blend.ClosestPoint(target, out t))
                {
                    blend.Dispose();
                    continue;
                }

                Point3d cp = blend.PointAt(t);
                // Each sample creates a new curve, so it is disposed as soon as its closest point
                // has been read.
                blend.Dispose();

                double dev = cp.DistanceTo(target);
                if (dev < minDeviation)
                {
                    minFactor = f[i];
                    minDeviation = dev;
                    minIndex = i;
                }
            }

            // A best sample at index 0, or no usable sample at all, narrows the range to the first
            // step.
            if (minIndex <= 0)
            {
                range.T0 = f[0];
                range.T1 = f[1];
            }
            else if (minIndex == SampleDensity-1)
            {
                // 13 and 14 are the last two sample indices for a SampleDensity of 15, so they
                // have to follow that constant.
                range.T0 = f[13];
                range.T1 = f[14];
            }
            else
            {
                // Otherwise the new range runs from the neighbour on one side of the best sample
                // to the neighbour on the other, two steps wide.
                range.T0 = f[minIndex - 1];
                range.T1 = f[minIndex + 1];
            }

            return true;
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.quarternary | GH_Exposure.obscure; }
        }

        public override Guid ComponentGuid
        {
            // The component is identified in saved documents by this GUID, so it has to stay
            // constant.
            get { return new Guid("{14CF43B6-5EB9-460f-899C-BDECE732213A}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return CurveComponents.Properties.Resources.BlendCurveThroughPoint_24x24; }
        }
    }
}
