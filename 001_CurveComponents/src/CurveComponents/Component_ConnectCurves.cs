/*
 * Joins a list of curves into one PolyCurve by blending the end of each curve into the start of
 * the next. When closing is requested, it also blends the end of the last back into the start of
 * the first. The continuity input is clamped to 0 to 2, null, invalid and closed curves are
 * dropped, and one bulge factor serves both ends of every blend. A single remaining curve is
 * returned unchanged when open, or joined with a blend from its end to its own start when closed.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Rhino.Geometry;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;

namespace CurveComponents
{
    public class Component_ConnectCurves : GH_Component
    {
        public Component_ConnectCurves()
          : base("连接曲线", "Connect",
              "连接一序列曲线。",
              "曲线", "Spline")
        { }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线", "C", "用来连接的曲线", GH_ParamAccess.list);
            pManager.AddIntegerParameter("连续性", "G", "混接的连续性(0=位置,1=相切,2=曲率)", GH_ParamAccess.item, 2);
            pManager.AddBooleanParameter("封闭", "L", "从全部曲线创建一个封闭环", GH_ParamAccess.item, true);
            pManager.AddNumberParameter("凸出", "B", "相连分段的凸出系数", GH_ParamAccess.item, 1.0);

            var cont = pManager[1] as Param_Integer;
            if (cont != null)
            {
                cont.AddNamedValue("位置", 0);
                cont.AddNamedValue("相切", 1);
                cont.AddNamedValue("曲率", 2);
            }
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线", "C", "已组合的分段与相连曲线", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess da)
        {
            List<Curve> crvs = new List<Curve>();
            int cont = (int) BlendContinuity.Curvature;
            bool closed = true;
            double bulge = 1.0;

            if (!da.GetDataList(0, crvs)) return;
            if (!da.GetData(1, ref cont)) return;
            if (!da.GetData(2, ref closed)) return;
            if (!da.GetData(3, ref bulge)) return;

            // Stop if we have no curves... 
            if (crvs.Count == 0) {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "至少需要一个曲线段。");
                return;
            }

            // ...or only one closed curve
            if (crvs.Count == 1 && crvs[0] != null && crvs[0].IsClosed) {
                da.SetData(0, crvs[0]);
                return;
            }

            // If cont is out of range, warn but continue.
            if (cont < (int)BlendContinuity.Position) {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无效的连续性，已假设为位置");
                cont = (int)BlendContinuity.Position;
            }
            else if (cont > (int)BlendContinuity.Curvature) {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无效的连续性，已假设为曲率");
                cont = (int)BlendContinuity.Curvature;
            }

            // Translate integer value into blend continuity
            BlendContinuity bc = BlendContinuity.Position;
            // After clamping, 0 is the only other value left, and it keeps the position default.
            if (cont == (int)BlendContinuity.Tangency)  bc = BlendContinuity.Tangency;
            if (cont == (int)BlendContinuity.Curvature) bc = BlendContinuity.Curvature;

            // Start by removing null curves
            for (int i = crvs.Count - 1; i >= 0; i--)
            {
                // Walking backwards lets RemoveAt drop entries without shifting the ones still to
                // be checked; null and invalid curves are dropped without a message.
                if (crvs[i] == null || !crvs[i].IsValid)
                    crvs.RemoveAt(i);

                // Closed curves cannot be blended, so they MUST be removed.
                else if (crvs[i].IsClosed)
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "仅开放曲线可以连接，封闭的分段将被忽略");
                    crvs.RemoveAt(i);
                }
            }

            // Stop if there are empty lists
            if (crvs.Count == 0)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "没有足够的有效分段用于连接");
                return;
            }

            // Handle single curves in a special manner.
            if (crvs.Count == 1)
            {
                if (!closed)
                {
                    da.SetData(0, crvs[0]);
                    return;
                }

                // Bulge around the start point to the end point
                var bulged = Curve.CreateBlendCurve(crvs[0],crvs[0],bc,bulge,bulge);

                // Failure to bulge? just return the original curve.
                if (bulged == null)
                {
                    da.SetData(0, crvs[0]);
                    return;
                }

                // The blend from the curve's end to its own start is added to the list, and
                // joining should give one closed curve; any other number of pieces falls back to
                // the original curve below.
                crvs.Add(bulged);
                var joined = Curve.JoinCurves(crvs);

                if (joined.Length == 1)
                {
                    da.SetData(0, joined[0]);
                    return;
                }

                // In case something really odd happens: return the original curve
                da.SetData(0, crvs[0]);
                return;
            }

            // Curves are appended in input order, each followed by its connector to the next. With
            // three curves and closing on, the order is C0, blend 0-1, C1, blend 1-2, C2, blend
            // 2-0; with closing off the last blend is left out.
            PolyCurve pCrv = new PolyCurve();
            for (int i = 0; i < crvs.Count; i++)
            {
                pCrv.Append(crvs[i]);

                if (i == crvs.Count - 1 && !closed)
                    break;

                int j = i + 1;
                if (j == crvs.Count)
                    j = 0;

                Curve nCrv = crvs[i];
                Curve pNext = crvs[j];
                // Ends that already touch within 1e-12 get no connector, so the next curve follows
                // directly.
                if (nCrv.PointAtEnd.DistanceTo(pNext.PointAtStart) < 1e-12)
                {
                    continue;
                }

                Curve Blend = Curve.CreateBlendCurve(nCrv, pNext, bc, bulge, bulge);
                if (Blend == null)
                {
                    // A failed blend still fills the gap, as a straight line between the two
                    // endpoints, without a message.
                    pCrv.Append(new Line(nCrv.PointAtEnd, pNext.PointAtStart));
                    continue;
                }

                pCrv.Append(Blend);
            }

            da.SetData(0, pCrv);
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.quarternary | GH_Exposure.obscure; }
        }

        public override Guid ComponentGuid
        {
            // The component is identified in saved documents by this GUID, so it has to stay
            // constant.
            get { return new Guid("{D0A1B843-873D-4d1d-965C-B5423B35F327}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return CurveComponents.Properties.Resources.BlendMultipleCurves_24x24; }
        }
    }
}
