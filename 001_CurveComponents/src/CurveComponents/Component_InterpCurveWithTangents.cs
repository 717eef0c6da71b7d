/*
 * Interpolates a cubic curve through a list of points, with optional start and end tangents and a
 * chosen knot spacing, and outputs the curve, its length and its domain. The inputs are V, then Ts
 * and Te (both default to the zero vector), then K, an integer with named values. SolveInstance
 * clamps K into 0..2 and maps it to a CurveKnotStyle. It filters out null or invalid points and
 * calls Curve.CreateInterpolatedCurve with the degree fixed at 3. Its ComponentGuid is the target
 * of Component_InterpCurveWithTangentsUpgrader2.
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
    public class Component_InterpCurveWithTangents : GH_Component
    {
        public Component_InterpCurveWithTangents()
            : base("内插(切)", "IntCrv(t)",
                   "通过一组具有切线的点创建一个内插点曲线。",
                   "曲线", "Spline")
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddPointParameter("顶点", "V", "内插点", GH_ParamAccess.list);
            pManager.AddVectorParameter("起始切线", "Ts", "曲线起始处的切线", GH_ParamAccess.item, Vector3d.Zero);
            pManager.AddVectorParameter("末尾切线", "Te", "曲线末尾处的切线", GH_ParamAccess.item, Vector3d.Zero);
            // The default of 1 selects chord-length spacing.
            pManager.AddIntegerParameter("节点样式", "K", "节点间距(0=均匀,1=弦长,2=弦长平方根)", GH_ParamAccess.item, 1);
            // pManager[3] is the K input just added. The named values give the integer a menu of
            // the three spacing choices, and the null check guards the cast.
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
            int spacing = 0;
            if (!DA.GetData(3, ref spacing))
                return;
            // K is clamped with a remark, not rejected: -1 becomes 0 (uniform) and 5 becomes 2
            // (square-root chord).
            if (spacing < 0)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "有效的节点间距值为0,1和2");
                spacing = 0;
            }
            if (spacing > 2)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "有效的节点间距值为0,1和2");
                spacing = 2;
            }
            // Uniform is the starting value, so spacing 0 needs no case in the switch.
            var knotStyle = CurveKnotStyle.Uniform;
            switch (spacing)
            {
                case 1:
                    knotStyle = CurveKnotStyle.Chord;
                    break;
                case 2:
                    knotStyle = CurveKnotStyle.SqrtChord;
                    break;
            }

            var tanStart = Vector3d.Zero;
            var tanEnd = Vector3d.Zero;
            // A failed tangent read stops the solve before any points are gathered.
            if (!DA.GetData(1, ref tanStart)) return;
            if (!DA.GetData(2, ref tanEnd)) return;

            var ghpoints = new List<GH_Point>();
            if (!DA.GetDataList(0, ghpoints))
                return;

            var points = new List<Point3d>();
            foreach (var point in ghpoints)
            {
                // Null and invalid points are dropped before the count check, so a list with one
                // good point and several bad ones is still too short.
                if (point != null && (point.IsValid))
                {
                  points.Add(point.Value);
                }
            }

            if (points.Count < 2)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "曲线顶点不足");
                return;
            }

            // The degree is passed as the literal 3, because this component has no degree input.
            var crv = Curve.CreateInterpolatedCurve(points, 3, knotStyle,  tanStart, tanEnd);
            if (crv != null)
            {
                DA.SetData(0, crv);
                var len = crv.GetLength();
                // An invalid length is replaced by 0 so the L output still gets a number.
                if (RhinoMath.IsValidDouble(len)) DA.SetData(1, len);
                else DA.SetData(1, 0.0);
                DA.SetData(2, crv.Domain);
            }
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.primary | GH_Exposure.obscure; }
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{75EB156D-D023-42F9-A85E-2F2456B8BCCE}"); }
        }

        protected override Bitmap Icon
        {
            get { return CurveComponents.Properties.Resources.InterpCrvWithTangents_24x24; }
        }
    }
}
