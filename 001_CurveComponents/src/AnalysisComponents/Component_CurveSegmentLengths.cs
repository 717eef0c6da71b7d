/*
 * Finds the shortest and longest pieces of a curve when it is split at its kinks, and reports each
 * piece's length and parameter interval. SolveInstance first builds a list of split parameters.
 * That list holds the domain ends, unless a closed curve's seam is tangent-smooth, plus every C1
 * break whose one-sided tangents are not parallel within the document's angle tolerance. The
 * sorted list is then walked pair by pair to measure each piece. A smooth closed seam adds one
 * more piece, which wraps from the last kink to the first. Outputs stay empty when no piece was
 * measured.
 */
using CurveComponents.Properties;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using Rhino;
using Rhino.Geometry;
using Rhino.UI;
using Rhino.UI.Controls;
using Rhino.Commands;

namespace AnalysisComponents
{
    public class Component_CurveSegmentLengths : GH_Component
    {
        // Each implementation of GH_Component must provide a public 
        // constructor without any arguments.
        // Category represents the Tab in which the component will appear, 
        // Subcategory the panel. If you use non-existing tab or panel names, 
        // new tabs/panels will automatically be created.
        public Component_CurveSegmentLengths()
          : base("分段长度", "LenSeg", "查找曲线中最短和最长的分段", "曲线", "Analysis")
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线", "C", "要测量的曲线", GH_ParamAccess.item);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddNumberParameter("最短长度", "Sl", "最短分段的长度", GH_ParamAccess.item);
            pManager.AddIntervalParameter("最短区间", "Sd", "最短分段的曲线区间", GH_ParamAccess.item);
            pManager.AddNumberParameter("最长长度", "Ll", "最长分段的长度", GH_ParamAccess.item);
            pManager.AddIntervalParameter("最长区间", "Ld", "最长分段的曲线区间", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            // --> Access Data
            Curve crv = null;
            // Nothing is output when the input is missing or cannot be read as a curve.
            if (false == DA.GetData(0, ref crv))
                return;

            // --> Solve process
            Continuity step = Continuity.C1_locus_continuous;
            // domainSt is where the discontinuity search starts, and it moves forward after each
            // break is found; domainEnd stays fixed.
            double domainSt = crv.Domain.Min;
            double domainEnd = crv.Domain.Max;
            double disCont = domainSt;

            // The active document's angle tolerance decides whether two tangents count as the same
            // direction, both at the seam and at each break.
            double ang = Rhino.RhinoDoc.ActiveDoc.ModelAngleToleranceRadians;

            var continuityParameters = new List<double>();
            bool smoothSeam = false;
            if (crv.IsClosed)
            {
                Vector3d vecSt = crv.TangentAt(domainSt);
                Vector3d vecEnd = crv.TangentAt(domainEnd);
                // IsParallelTo returns 1 only for vectors pointing the same way, so an
                // antiparallel (cusp) seam is also treated as a kink and both domain ends become
                // split points.
                if (vecSt.IsParallelTo(vecEnd, ang) != 1)
                {
                    continuityParameters.Add(domainSt);
                    continuityParameters.Add(domainEnd);
                }
                else
                    smoothSeam = true;
            }
            else
            {
                // An open curve's ends always bound its first and last pieces.
                continuityParameters.Add(domainSt);
                continuityParameters.Add(domainEnd);
            }

            // Each call finds the next C1 break after domainSt, and the loop ends when none
            // remain.
            while (crv.GetNextDiscontinuity(step, domainSt, domainEnd, out disCont))
            {
                // A break within SqrtEpsilon of the end is the end itself, which is already in the
                // list or was left out for a smooth seam, so the search stops.
                if (Math.Abs(domainEnd - disCont) < RhinoMath.SqrtEpsilon)
                    break;
                domainSt = disCont;

                // Index 1 of DerivativeAt is the first derivative; evaluating below and above
                // gives the tangent on each side of the break.
                var t0 = crv.DerivativeAt(disCont, 1, CurveEvaluationSide.Below)[1];
                var t1 = crv.DerivativeAt(disCont, 1, CurveEvaluationSide.Above)[1];

                // Breaks where only the derivative length changes and the direction stays the same
                // are not kinks, so they are not added.
                if (t0.IsParallelTo(t1, ang) != 1)
                    continuityParameters.Add(disCont);
            }

            // Sorting moves the end parameters, which were added first, into place around the
            // interior kinks; e.g. an open curve on [0,3] with kinks at 1 and 2 gives [0,3,1,2],
            // which sorts to [0,1,2,3].
            continuityParameters.Sort();

            // get the domains bewteen the continuity params
            double shortest = double.MaxValue;
            // These are sentinels: a value still at MaxValue or MinValue after measuring means no
            // piece was found.
            double longest = double.MinValue;
            Interval shortDomain = Interval.Unset;
            Interval longDomain = Interval.Unset;

            // Each adjacent pair of split parameters bounds one piece; the example above gives
            // [0,1], [1,2] and [2,3].
            for (int i = 0; i < continuityParameters.Count - 1; i++)
            {
                Interval div = new Interval(continuityParameters[i], continuityParameters[i + 1]);

                // Skips the zero-width interval that a duplicated parameter would create.
                if (div.IsSingleton)
                    continue;

                double crvLen = crv.GetLength(div);

                // Strict comparisons keep the first piece found when several pieces have the same
                // length.
                if (crvLen < shortest)
                {
                    shortest = crvLen;
                    shortDomain = div;
                }

                if (crvLen > longest)
                {
                    longest = crvLen;
                    longDomain = div;
                }
            }

            // With a smooth seam the last and first kinks bound one segment that runs across the seam.
            if (smoothSeam && continuityParameters.Count > 0)
            {
                // With a smooth seam the list holds only interior kinks, so first and last are the
                // kinks nearest the seam on either side.
                double first = continuityParameters[0];
                double last = continuityParameters[continuityParameters.Count - 1];
                // The wrapping piece is measured in two parts: from the last kink to the domain
                // end, and from the domain start to the first kink. With a single kink at t, first
                // equals last and this length is the whole curve.
                double seamLen = crv.GetLength(new Interval(last, crv.Domain.Max)) + crv.GetLength(new Interval(crv.Domain.Min, first));
                // The interval runs backwards, from last to first, because the piece crosses the
                // seam.
                Interval seamDomain = new Interval(last, first);

                if (seamLen < shortest)
                {
                    shortest = seamLen;
                    shortDomain = seamDomain;
                }

                if (seamLen > longest)
                {
                    longest = seamLen;
                    longDomain = seamDomain;
                }
            }
            // <-- Solve process

            // --> Set Data
            if (shortest != double.MaxValue)
            {
                // Reached only if at least one piece was measured; a closed curve with a smooth
                // seam and no kinks leaves all four outputs unset.
                DA.SetData(0, shortest);
                DA.SetData(1, shortDomain);
            }

            if (longest != double.MinValue)
            {
                DA.SetData(2, longest);
                DA.SetData(3, longDomain);
            }
            // <-- Set Data
        }

        public override GH_Exposure Exposure
        {
            // Puts the component in the fourth section of its panel and flags it obscure.
            get { return GH_Exposure.quarternary | GH_Exposure.obscure; }
        }

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            // Saved documents refer to this component by this ID.
            get { return new Guid("{F88A6CD9-1035-4361-B896-4F2DFE79272D}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get
            {
                return Resources.CurveSegmentLength_24x24;
            }
        }
    }
}
