/*
 * Builds a curve through points with a given tangent at every point. It first assembles a control
 * polygon, then fits an odd-degree control point curve to it. SolveInstance requires point and
 * tangent lists of equal length with at least two items, then reads blend B and degree D. It
 * clamps D into 3..11 and raises even values by one. InterpolateCurve places handle points before
 * and after each point along its unit tangent, scaled by blend times the distance to the
 * neighbour. CP0 and CP1 then split each handle into the control points passed to
 * Curve.CreateControlPointCurve.
 */
using System;
using System.Drawing;

using Rhino;
using Rhino.Geometry;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using System.Collections.Generic;

namespace CurveComponents
{
    public class Component_InterpTangentialCurve : GH_Component, IGH_InitCodeAware
    {
        public Component_InterpTangentialCurve()
            : base("切线曲线", "TanCurve",
                   "通过一组具有切线的点创建曲线。",
                   "曲线", "Spline")
        {
        }

        void IGH_InitCodeAware.SetInitCode(string code)
        {
            // Init code goes to input 2, the blend factor B.
            AssignInitCodeToInputParameter(2, code);
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddPointParameter("顶点", "V", "内插点", GH_ParamAccess.list);
            pManager.AddVectorParameter("切向", "T", "全部内插点的切线向量", GH_ParamAccess.list);
            pManager.AddNumberParameter("混合", "B", "混合系数",GH_ParamAccess.item, 0.5);
            pManager.AddIntegerParameter("阶数", "D", "曲线阶数(仅支持奇数阶)", GH_ParamAccess.item, 3);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线", "C", "产生的nurbs曲线", GH_ParamAccess.item);
            pManager.AddNumberParameter("长度", "L", "曲线长度", GH_ParamAccess.item);
            pManager.AddIntervalParameter("区间", "D", "曲线区间", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            var points = new List<Point3d>();
            var tangents = new List<Vector3d>();
            if (!DA.GetDataList(0, points))
                return;
            if (!DA.GetDataList(1, tangents))
                return;
            // The lists are paired by index, so each point must have exactly one tangent.
            if (points.Count != tangents.Count)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "你必须提供等量的点和切线");
                return;
            }
            if (points.Count < 2)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "你必须至少提供两点");
                return;
            }
            for (var i = 0; i < tangents.Count; i++) tangents[i].Unitize();

            var blend = 0.5;
            var degree = 3;
            if (!DA.GetData(2, ref blend)) return;
            if (!DA.GetData(3, ref degree)) return;
            // A NaN or otherwise invalid blend ends the solve with no output.
            if (!RhinoMath.IsValidDouble(blend)) return;
            // The degree is clamped into 3..11 before the parity check.
            if (degree < 3)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "阶数必须至少为3");
                degree = 3;
            }
            if (degree > 11)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "阶数必须小于等于11");
                degree = 11;
            }
            // Even degrees are raised by one: D=4 becomes 5 and D=10 becomes 11. Because D is
            // capped at 11 first, the result never exceeds 11.
            if (degree % 2 == 0)
            {
                degree++;
                AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "只允许奇数阶");
            }

            var crv = this.InterpolateCurve(points.ToArray(), tangents.ToArray(), degree, blend);
            DA.SetData(0, crv);
            DA.SetData(1, crv.GetLength());
            DA.SetData(2, crv.Domain);
        }

        /// <summary>
        /// Collects control points in point order. With k = floor(degree/2), the first point
        /// contributes 1+k control points, each interior point 2k+1, and the last point k+1. For
        /// degree 3 and 3 points this gives 2+3+2 = 7 control points.
        /// </summary>
        private Curve InterpolateCurve(Point3d[] points, Vector3d[] tangents, int degree, double blend)
        {
            // list of all points to construct control point curve
            var all = new List<Point3d>();

            // make tangents unit vectors
            for (var i = 0; i < tangents.Length; i++) tangents[i].Unitize();

            var i1 = points.Length - 1;
            for (var i = 0; i <= i1; i++)
            {
                // At the ends the missing neighbour is replaced by Pi itself, so that side's
                // distance is 0. The i > 0 and i < i1 guards below keep that collapsed side out of
                // the polygon.
                var Pprev = points[i];
                var Pi = points[i];
                var Pnext = points[i];
                if (i > 0) Pprev = points[i - 1];
                if (i < i1) Pnext = points[i + 1];

                // scale tangents
                // keep the tangent length proportional to the chord length
                var λprev = Pi.DistanceTo(Pprev);
                var λnext = Pi.DistanceTo(Pnext);
                // Handle points are Pi minus and plus the unit tangent, scaled by blend times the
                // chord. With a chord of 10 and a blend of 0.5, the handle lies 5 units from Pi.
                Pprev = Pi - (λprev * blend * tangents[i]);
                Pnext = Pi + (λnext * blend * tangents[i]);

                // Both lines run through Pi, so the points taken from them are collinear with Pi
                // along its tangent.
                var line0 = new Line(Pprev, Pi);
                var line1 = new Line(Pi, Pnext);

                // The order is incoming points, then Pi, then outgoing points, which keeps the
                // polygon running along the point sequence.
                if (i > 0) all.AddRange(CP0(line0, degree));
                all.Add(Pi);
                if (i < i1) all.AddRange(CP1(line1, degree));
            }

            // The assembled polygon and the odd degree go to CreateControlPointCurve, whose result
            // is returned as is.
            var crv = Curve.CreateControlPointCurve(all, degree);
            return crv;
        }

        /// <summary>
        /// Returns floor(degree/2) points from the start of the line up to, but excluding, Pi at
        /// its end. For degree 5, t is 0 and 0.5, giving Pprev and the midpoint. i is an int, but
        /// Math.Floor returns a double, so the division is floating-point.
        /// </summary>
        private List<Point3d> CP0(Line line, int degree)
        {
            var CP = new List<Point3d>();
            for (var i = 0; i < Math.Floor(0.5 * degree); i++)
            {
                var t = i / Math.Floor(0.5 * degree);
                CP.Add(line.PointAt(t));
            }
            return CP;
        }

        /// <summary>
        /// Mirrors CP0 by skipping Pi at t=0 and including the far end. For degree 5, t is 0.5 and
        /// 1, giving the midpoint and Pnext. Pi is therefore added only once, by InterpolateCurve
        /// itself.
        /// </summary>
        private List<Point3d> CP1(Line line, int degree)
        {
            var CP = new List<Point3d>();
            for (var i = 1; i <= Math.Floor(0.5 * degree); i++)
            {
                var t = i / Math.Floor(0.5 * degree);
                CP.Add(line.PointAt(t));
            }
            return CP;
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.primary | GH_Exposure.obscure; }
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{F73498C5-178B-4E09-AD61-73D172FA6E56}"); }
        }

        protected override Bitmap Icon
        {
            get { return CurveComponents.Properties.Resources.TangentCurve_24x24; }
        }
    }
}
