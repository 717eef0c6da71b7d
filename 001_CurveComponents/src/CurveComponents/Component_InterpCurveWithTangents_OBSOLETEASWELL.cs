/*
 * A hidden tangent interpolation component that builds a cubic curve through points, with end
 * tangents and a knot style. Its inputs are V, D, Ts, Te and K, so the tangents sit at indices 2
 * and 3 and the knot style at 4. SolveInstance reads D and K and forces D to 3. It clamps K into
 * 0..2, maps K to a CurveKnotStyle, filters invalid points and calls
 * Curve.CreateInterpolatedCurve. Its GUID is the target of
 * Component_InterpCurveWithTangentsUpgrader and the source of
 * Component_InterpCurveWithTangentsUpgrader2.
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
    public class Component_InterpCurveWithTangents_OBSOLETEASWELL : GH_Component, IGH_InitCodeAware
    {
        public Component_InterpCurveWithTangents_OBSOLETEASWELL()
            : base("内插(切)", "IntCrv(t)",
                   "通过一组具有切线的点创建一个内插点曲线。",
                   "曲线", "Spline")
        {
        }

        void IGH_InitCodeAware.SetInitCode(string code)
        {
            // Init code goes to input 1, the degree, which SolveInstance then replaces with 3
            // whenever it differs.
            AssignInitCodeToInputParameter(1, code);
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddPointParameter("顶点", "V", "内插点", GH_ParamAccess.list);
            pManager.AddIntegerParameter("阶数", "D", "曲线阶数(目前只有3是有效阶数)。", GH_ParamAccess.item, 3);
            pManager.AddVectorParameter("起始切线", "Ts", "曲线起始处的切线", GH_ParamAccess.item, Vector3d.Zero);
            pManager.AddVectorParameter("末尾切线", "Te", "曲线末尾处的切线", GH_ParamAccess.item, Vector3d.Zero);
            pManager.AddIntegerParameter("节点样式", "K", "节点间距(0=均匀,1=弦长,2=弦长平方根)", GH_ParamAccess.item, 1);
            // Index 4 is K in this layout, one position later than in
            // Component_InterpCurveWithTangents because of the degree input at index 1.
            var param = pManager[4] as Grasshopper.Kernel.Parameters.Param_Integer;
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
            int spacing = 0;
            // Degree and spacing are read before the tangents and points, and a failed read ends
            // the solve with no outputs.
            if (!DA.GetData(1, ref degree))
                return;
            if (!DA.GetData(4, ref spacing))
                return;
            // Any degree other than 3 is replaced by 3 with a remark, so D=5 still produces a
            // cubic curve.
            if (degree != 3)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "我们很抱歉，但目前只有3阶曲线是可用的。");
                degree = 3;
            }
            // K is clamped into 0..2 with a remark: -3 gives uniform and 7 gives square-root
            // chord.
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
            CurveKnotStyle knotStyle;
            // Spacing 1 maps to Chord and 2 to SqrtChord, while 0 reaches the default case and
            // gives Uniform.
            switch (spacing)
            {
                case 1:
                    knotStyle = CurveKnotStyle.Chord;
                    break;
                case 2:
                    knotStyle = CurveKnotStyle.SqrtChord;
                    break;
                default:
                    knotStyle = CurveKnotStyle.Uniform;
                    break;
            }

            Vector3d tanStart = Vector3d.Zero;
            Vector3d tanEnd = Vector3d.Zero;
            // Tangents come from indices 2 and 3 and default to the zero vector when the inputs
            // are unconnected.
            if (!DA.GetData(2, ref tanStart)) return;
            if (!DA.GetData(3, ref tanEnd)) return;

            var ghpoints = new List<GH_Point>();
            if (!DA.GetDataList(0, ghpoints))
                return;

            var points = new List<Point3d>();
            // Points that are null or invalid are skipped, so they neither break the curve call
            // nor count toward the minimum of two.
            foreach (GH_Point point in ghpoints)
            {
                if (point == null) continue;
                if (!point.IsValid) continue;
                points.Add(point.Value);
            }

            // Fewer than two valid points gives a warning and leaves all outputs empty.
            if (points.Count < 2)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "曲线顶点不足");
                return;
            }

            Curve crv = Curve.CreateInterpolatedCurve(points, 3, knotStyle,  tanStart, tanEnd);
            if (crv != null)
            {
                DA.SetData(0, crv);
                double len = crv.GetLength();
                // An invalid length is output as 0 so L always carries a number when a curve was
                // built.
                if (RhinoMath.IsValidDouble(len)) DA.SetData(1, len);
                else DA.SetData(1, 0.0);
                DA.SetData(2, crv.Domain);
            }
        }

        public override GH_Exposure Exposure
        {
            // Hidden keeps the component off the toolbar while it remains loadable.
            get { return GH_Exposure.hidden; }
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{50870118-BE51-4872-AB3C-410D79F2356E}"); }
        }

        protected override Bitmap Icon
        {
            get { return CurveComponents.Properties.Resources.InterpCrvWithTangents_24x24; }
        }
    }
}
