using System;

using Grasshopper.Kernel;
using Rhino.Geometry;

// ReSharper disable once CheckNamespace
namespace CurveComponents
{
    /// <summary>
    /// Component_FilletCurve is a Grasshopper component that creates a fillet on a curve at a given parameter location.
    /// It allows for customization of the fillet's radius, resulting in smooth transitions in curves.
    /// </summary>
    public class Component_FilletCurve : GH_Component
    {
        public Component_FilletCurve()
          : base("倒圆角", "Fillet", "在参数处将曲线倒圆角", "曲线", "Util")
        {
        }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线", "C", "要倒圆角的曲线", GH_ParamAccess.item);
            pManager.AddNumberParameter("参数", "t", "倒圆角处的曲线参数", GH_ParamAccess.item);
            pManager.AddNumberParameter("半径", "R", "倒圆角的半径", GH_ParamAccess.item);
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线", "C", "已倒圆角的曲线", GH_ParamAccess.item);
            pManager.AddNumberParameter("参数", "t", "倒圆角最终发生处的参数", GH_ParamAccess.item);
        }

        /// <summary>
        /// Fillets the curve at the C1 kink nearest t, or at the seam of a closed curve. On failure
        /// or invalid input the curve is passed through unchanged.
        /// </summary>
        protected override void SolveInstance(IGH_DataAccess DA)
        {
            Curve curve = null;
            double parameter = double.NaN;
            double radius = double.NaN;

            if (!DA.GetData(0, ref curve)) return;
            if (!DA.GetData(1, ref parameter)) return;
            if (!DA.GetData(2, ref radius)) return;

            // A zero radius passes the curve through with no message.
            if (radius == 0)
            {
                DA.SetData(0, curve);
                return;
            }
            if (radius < 0)
            {
                DA.SetData(0, curve);
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "半径必须大于等于0");
                return;
            }
            if (parameter < curve.Domain.Min)
            {
                DA.SetData(0, curve);
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "参数太小");
                return;
            }
            if (parameter > curve.Domain.Max)
            {
                DA.SetData(0, curve);
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "参数太大");
                return;
            }

            // Standard case
            double t = parameter;

            // Special case used to identify possible closed curve discontinuity
            double tDelta_min = double.MaxValue;
            double t0 = curve.Domain.Min, t1 = curve.Domain.Max;
            // For closed curves, seam discontinuity can't be detected directly
            Vector3d tv = curve.TangentAtStart;
            // A closed curve whose end tangents differ has a kink at its seam. The seam starts as
            // the candidate with its distance from t as the one to beat.
            if (curve.IsClosed && tv.IsParallelTo(curve.TangentAtEnd) != 1)
            {
                // Parameter setting for true curve seam, if given
                t = t0;
                // Initialize in case seam is the only discontinuity
                tDelta_min = Math.Min(Math.Abs(parameter - t0), Math.Abs(parameter - t1));
            }

            // find all discontinuities
            while (curve.GetNextDiscontinuity(Continuity.C1_continuous, t0, curve.Domain.Max - 1.0e-9, out t1) && t1 > t0)
            {
                // exit if already have desired discontinuity
                if (parameter == t1)
                {
                    t = t1;
                    break;
                }
                // Find closest discontinuity
                double tDelta = Math.Abs(parameter - t1);
                if (tDelta < tDelta_min)
                {
                    tDelta_min = tDelta;
                    t = t1;
                }

                t0 = t1;
            }

            // The output parameter is where the fillet is attempted. If no kink or seam is found
            // this is t itself, which is not snapped.
            DA.SetData(1, t);

            // At a domain end the curve is filleted against itself across the seam. The part
            // between the fillet points is kept, and an arc closes the gap.
            if (t == curve.Domain.Min || t == curve.Domain.Max)
            {
                // Evaluation fillet on non-singular curve
                if (!Curve.GetFilletPoints(curve, curve, radius, curve.Domain.Min, curve.Domain.Max, out t0, out t1, out Plane cyl))
                {
                    DA.SetData(0, curve);
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "倒圆角失败");
                    return;
                }

                // swap if t1 less than t0
                if (t1 < t0)
                {
                    double temp = t0;
                    t0 = t1;
                    t1 = temp;
                }

                // split the curve
                Curve c0 = curve.Trim(t0, t1);

                // Create fillet arc, opposite to output due to evaluation mode
                var arc = new Arc(c0.PointAtEnd, c0.TangentAtEnd, c0.PointAtStart);

                // join the curves together into a single curve
                Curve[] crv = Curve.JoinCurves(new Curve[] { c0, new ArcCurve(arc) });
                if (crv == null)
                {
                    DA.SetData(0, curve);
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "倒圆角组合失败");
                    return;
                }
                // More than one joined piece means the arc did not connect, which is treated as
                // failure.
                if (crv.Length > 1)
                {
                    DA.SetData(0, curve);
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "倒圆角组合失败");
                    return;
                }

                DA.SetData(0, crv[0]);
                return;
            }

            // Split curve at discontinuity parameter t
            Curve cp0 = curve.Trim(curve.Domain.Min, t);
            Curve cp1 = curve.Trim(t, curve.Domain.Max);

            // Fillet between split curves
            if (!Curve.GetFilletPoints(cp0, cp1, radius, cp0.Domain.Max, cp1.Domain.Min, out t0, out t1, out Plane cyl2))
            {
                DA.SetData(0, curve);
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "倒圆角失败");
                return;
            }

            // Split again
            cp0 = cp0.Trim(cp0.Domain.Min, t0);
            cp1 = cp1.Trim(t1, cp1.Domain.Max);

            // Filleted curve segments
            var fil = new Arc(cp0.PointAtEnd, cp0.TangentAtEnd, cp1.PointAtStart);

            // Rejoin filleted curves
            Curve[] crv2 = Curve.JoinCurves(new Curve[] { cp0, new ArcCurve(fil), cp1 });
            if (crv2 == null)
            {
                DA.SetData(0, curve);
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "倒圆角组合失败");
                return;
            }
            if (crv2.Length > 1)
            {
                DA.SetData(0, curve);
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "倒圆角组合失败");
                return;
            }

            // Result
            DA.SetData(0, crv2[0]);
        }

        public override GH_Exposure Exposure => GH_Exposure.secondary | GH_Exposure.obscure;
        public override Guid ComponentGuid => new Guid("{C92CDFC8-3DF8-4c4e-ABC1-EDE092A0AA8A}");
        protected override System.Drawing.Bitmap Icon => Properties.Resources.FilletCurve_24x24;
    }
}
