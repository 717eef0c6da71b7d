/*
 * Builds an interpolated curve through input points with a chosen degree, periodicity and knot
 * spacing. Out-of-range inputs are clamped with warnings rather than rejected. For periodic input,
 * the first point is appended when the point list is not already closed. Each component outputs
 * the curve, its length and its domain. The obsolete variant always uses uniform knots, and its
 * GUID matches UpgradeFrom in Component_InterpCurveUpgrader, which swaps it for the current GUID.
 * That upgrader adds a K input with persistent value 0, so upgraded definitions keep uniform
 * spacing.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using Grasshopper.Kernel;
using Rhino.Geometry;
using Rhino;
using Grasshopper.Kernel.Types;

namespace CurveComponents
{
    public class Component_InterpCurve : GH_Component, IGH_InitCodeAware
    {
        public Component_InterpCurve()
            : base("内插", "IntCrv", "通过一组点创建一个内插点曲线。", "曲线", "Spline")
        {
        }

        void IGH_InitCodeAware.SetInitCode(string code)
        {
            // Init code typed when placing the component goes to input 1, the degree.
            AssignInitCodeToInputParameter(1, code);
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddPointParameter("顶点", "V", "内插点", GH_ParamAccess.list);

            pManager.AddIntegerParameter("阶数", "D", "曲线阶数", GH_ParamAccess.item, 3);
            pManager.AddBooleanParameter("周期性", "P", "周期曲线", GH_ParamAccess.item, false);
            // New instances default to chord spacing (1), unlike upgraded ones, which get 0 from
            // the upgrader.
            pManager.AddIntegerParameter("节点样式", "K", "节点间距(0=均匀,1=弦长,2=弦长平方根)", GH_ParamAccess.item, 1);

            // Index 3 is the K input registered above; the named values give it a pick list of the
            // three spacing styles.
            var param = pManager[3] as Grasshopper.Kernel.Parameters.Param_Integer;
            if (param != null)
            {
                param.AddNamedValue("均匀间距", 0);
                param.AddNamedValue("弦长间距", 1);
                param.AddNamedValue("弦长平方根间距", 2);
            }
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线", "C", "产生的nurbs曲线", GH_ParamAccess.item);
            pManager.AddNumberParameter("长度", "L", "曲线长度", GH_ParamAccess.item);
            pManager.AddIntervalParameter("区间", "D", "曲线区间", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            int degree = 0;
            int style = 0;
            bool periodic = false;
            // Any missing scalar input ends the solve without output.
            if (!DA.GetData(1, ref degree)) { return; }
            if (!DA.GetData(2, ref periodic)) { return; }
            if (!DA.GetData(3, ref style)) { return; }

            // Degree is clamped to 1..11; for example, 0 becomes 1 and 12 becomes 11.
            if (degree < 1)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "曲线阶数必须大于零");
                degree = 1;
            }

            if (degree > 11)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "曲线阶数必须小于十二");
                degree = 11;
            }

            // Even degrees are bumped to the next odd degree: 4 becomes 5, and a clamped 10
            // becomes 11, so the result still stays at or below 11.
            switch (degree)
            {
                case 2:
                case 4:
                case 6:
                case 8:
                case 10:
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "内插不允许偶数阶");
                    degree++;
                    break;
            }

            // Style is clamped to 0..2; for example, -1 becomes uniform and 5 becomes square-root
            // chord spacing.
            if (style < 0)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "有效的节点间距值为0,1和2");
                style = 0;
            }
            if (style > 2)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "有效的节点间距值为0,1和2");
                style = 2;
            }

            CurveKnotStyle knots = CurveKnotStyle.Uniform;
            // Each spacing style has a separate periodic variant, so the periodic flag is folded
            // into the knot style here.
            switch (style)
            {
                case 1:
                    knots = periodic ? CurveKnotStyle.ChordPeriodic : CurveKnotStyle.Chord;
                    break;
                case 2:
                    knots = periodic ? CurveKnotStyle.ChordSquareRootPeriodic : CurveKnotStyle.ChordSquareRoot;
                    break;
                default:
                    knots = periodic ? CurveKnotStyle.UniformPeriodic : CurveKnotStyle.Uniform;
                    break;
            }

            List<GH_Point> _pts = new List<GH_Point>();
            if (!DA.GetDataList(0, _pts)) { return; }

            List<Point3d> pts = new List<Point3d>();
            foreach (GH_Point _pt in _pts)
            {
                // Null and invalid points are dropped before the count check, so they do not count
                // toward the minimum of two.
                if (_pt == null) continue;
                if (!_pt.IsValid) continue;
                pts.Add(_pt.Value);
            }

            //点的数量不应该小于2
            if (pts.Count < 2)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "曲线的插值点不足");
                return;
            }

            // The closing point is appended unless the first and last points already coincide
            // within 1e-12.
            if (periodic)
            {
                Point3d first = pts[0];
                Point3d last = pts[pts.Count - 1];
                if (first.DistanceTo(last) > 1.0e-12)
                {
                    pts.Add(first);
                }
            }


            // If interpolation returns null, no outputs are set.
            Rhino.Geometry.Curve rc = Rhino.Geometry.Curve.CreateInterpolatedCurve(pts, degree, knots);

            if (rc != null)
            {
                DA.SetData(0, rc);
                double length = rc.GetLength();
                // A length that is not a valid double is reported as 0.
                if (Rhino.RhinoMath.IsValidDouble(length)) DA.SetData(1, length);
                else DA.SetData(1, 0.0);
                DA.SetData(2, rc.Domain);
            }
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.primary; }
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{2B2A4145-3DFF-41d4-A8DE-1EA9D29EEF33}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get
            {
                return Properties.Resources.InterpCrv_24x24;
            }
        }
    }

    /// <summary>
    /// Hidden predecessor of Component_InterpCurve; it has no knot-style input and is replaced by
    /// the upgrader.
    /// </summary>
    [Obsolete]
    public class Component_InterpCurve_OBSOLETE : GH_Component, IGH_InitCodeAware
    {
        public Component_InterpCurve_OBSOLETE()
            : base("内插", "IntCrv", "通过一组点创建一个内插点曲线。", "曲线", "Spline")
        {
        }

        void IGH_InitCodeAware.SetInitCode(string code)
        {
            AssignInitCodeToInputParameter(1, code);
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddPointParameter("顶点", "V", "内插点", GH_ParamAccess.list);
            pManager.AddIntegerParameter("阶数", "D", "曲线阶数", GH_ParamAccess.item, 3);
            pManager.AddBooleanParameter("周期性", "P", "周期曲线", GH_ParamAccess.item, false);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("曲线", "C", "产生的nurbs曲线", GH_ParamAccess.item);
            pManager.AddNumberParameter("长度", "L", "曲线长度", GH_ParamAccess.item);
            pManager.AddIntervalParameter("区间", "D", "曲线区间", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            int degree = 0;
            bool periodic = false;
            if (!DA.GetData(1, ref degree)) { return; }
            if (!DA.GetData(2, ref periodic)) { return; }

            // Unlike the current component, an out-of-range degree is an error and produces no
            // output; even degrees are passed on unchanged.
            if (degree < 1 || degree > 11)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "无效的曲线阶数(" + degree + ")");
                return;
            }

            List<GH_Point> _pts = new List<GH_Point>();
            if (!DA.GetDataList(0, _pts)) { return; }

            List<Point3d> pts = new List<Point3d>();
            foreach (GH_Point _pt in _pts)
            {
                if (_pt == null) continue;
                if (!_pt.IsValid) continue;
                pts.Add(_pt.Value);
            }

            if (pts.Count < 2)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "曲线顶点不足");
                return;
            }

            if (periodic)
            {
                Point3d first = pts[0];
                Point3d last = pts[pts.Count - 1];
                // This threshold is 100 times the smallest positive double, so the first point is
                // appended unless the first and last points coincide almost exactly.
                double multiplier = 100;
                double threshold = double.Epsilon * multiplier;
                if (first.DistanceTo(last) > threshold)
                {
                    pts.Add(first);
                }
            }

            Rhino.Geometry.Curve rc;
            // Knot spacing is always uniform here, which is why the upgrader sets K to 0.
            if (periodic)
            {
                rc = Rhino.Geometry.Curve.CreateInterpolatedCurve(pts, degree, CurveKnotStyle.UniformPeriodic);
            }
            else
            {
                rc = Rhino.Geometry.Curve.CreateInterpolatedCurve(pts, degree, CurveKnotStyle.Uniform);
            }

            if (rc != null)
            {
                DA.SetData(0, rc);
                double length = rc.GetLength();
                if (Rhino.RhinoMath.IsValidDouble(length)) DA.SetData(1, length);
                else DA.SetData(1, 0.0);
                DA.SetData(2, rc.Domain);
            }
        }

        /// <summary>
        /// Hidden exposure keeps this component off the toolbar while existing definitions can
        /// still load it.
        /// </summary>
        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.hidden; }
        }

        //ID changed for Grasshopper V0.8 release - compatability will be provided
        public override Guid ComponentGuid
        {
            get { return new Guid("{F5EA9D41-F062-487e-8DBF-7666CA53FBCD}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get
            {
                return Properties.Resources.InterpCrv_24x24;
            }
        }
    }
}
