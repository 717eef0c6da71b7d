/*
 * Builds a NURBS curve from a list of control points and outputs the curve, its length and its
 * domain. SolveInstance reads the degree D and the periodic flag P first and clamps D into 1..11.
 * It then drops null or invalid points and lowers D again when it is not below the point count.
 * Only then does it call NurbsCurve.Create. Init code typed when the component is placed goes to
 * the degree input.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

using Rhino;
using Rhino.Geometry;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

namespace CurveComponents
{
    public class Component_Curve : GH_Component, IGH_InitCodeAware
    {
        public Component_Curve()
            : base("Nurbs曲线", "Nurbs",
                   "从控制点构造一个nurbs曲线。",
                   "曲线", "Spline")
        {
        }

        void IGH_InitCodeAware.SetInitCode(string code)
        {
            // Index 1 is the degree input D, so init code such as 5 sets the degree.
            AssignInitCodeToInputParameter(1, code);
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddPointParameter("顶点", "V", "曲线控制点", GH_ParamAccess.list);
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
            bool closed = false;
            // Degree and periodicity are read before the points, and a failed read ends the solve
            // with all outputs empty.
            if (!DA.GetData(1, ref degree)) return;
            if (!DA.GetData(2, ref closed)) return;
            // Out-of-range degrees are clamped with a warning rather than rejected: 0 becomes 1
            // and 14 becomes 11.
            if (degree < 1)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "阶数必须大于等于1");
                degree = 1;
            }
            if (degree > 11)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "阶数必须小于等于11");
                degree = 11;
            }

            var ghpoints = new List<GH_Point>();
            if (!DA.GetDataList(0, ghpoints))
                return;

            var points = new List<Point3d>();
            foreach (var point in ghpoints)
            {
                // Skipped points are not counted, so the two-point check below applies to valid
                // points only.
                if (point == null) continue;
                if (!point.IsValid) continue;
                points.Add(point.Value);
            }

            if (points.Count < 2)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "曲线顶点不足");
                return;
            }
            // A curve needs more control points than its degree. With 3 points and D=3 the degree
            // drops to 2, and with 2 points any degree becomes 1.
            if (degree >= points.Count)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "阶数必须小于控制点数");
                degree = points.Count - 1;
            }

            var crv = NurbsCurve.Create(closed, degree, points);
            // If NurbsCurve.Create returns null, none of the three outputs is set.
            if (crv != null)
            {
                DA.SetData(0, crv);
                var len = crv.GetLength();
                // A length that is not a valid double is output as 0, so the L output is never
                // left empty when a curve exists.
                if (RhinoMath.IsValidDouble(len)) DA.SetData(1, len);
                else DA.SetData(1, 0.0);
                DA.SetData(2, crv.Domain);
            }
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.primary; }
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{DDE71AEF-D6ED-40a6-AF98-6B0673983C82}"); }
        }

        protected override Bitmap Icon
        {
            get { return CurveComponents.Properties.Resources.NurbsCurve_24x24; }
        }
    }
}
