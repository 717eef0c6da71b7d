/*
 * Holds the earliest hidden tangent interpolation component and the upgrader that replaces it. The
 * component takes points V, degree D and end tangents Ts and Te. It rejects degrees outside 1..11
 * and interpolates the filtered points with uniform knots.
 * Component_InterpCurveWithTangentsUpgrader swaps it for
 * Component_InterpCurveWithTangents_OBSOLETEASWELL and appends the knot-style input that component
 * reads.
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
    public class Component_InterpCurveWithTangents_OBSOLETE : GH_Component, IGH_InitCodeAware
    {
        public Component_InterpCurveWithTangents_OBSOLETE()
            : base("内插(切)", "IntCrv(t)",
                   "通过一组具有切线的点创建一个内插点曲线。",
                   "曲线", "Spline")
        {
        }

        void IGH_InitCodeAware.SetInitCode(string code)
        {
            // Init code goes to input 1, the degree D.
            AssignInitCodeToInputParameter(1, code);
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddPointParameter("顶点", "V", "内插点", GH_ParamAccess.list);
            pManager.AddIntegerParameter("阶数", "D", "曲线阶数", GH_ParamAccess.item, 3);
            pManager.AddVectorParameter("起始切线", "Ts", "曲线起始处的切线", GH_ParamAccess.item, Vector3d.Zero);
            pManager.AddVectorParameter("末尾切线", "Te", "曲线末尾处的切线", GH_ParamAccess.item, Vector3d.Zero);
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
            if (!DA.GetData(1, ref degree))
                return;
            // Unlike the later components, an out-of-range degree is not clamped: D=0 or D=12
            // gives a warning naming the value and no output.
            if (degree < 1 || degree > 11)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, string.Format("无效的曲线阶数({0})", degree));
                return;
            }

            // Unset is only the starting value. Both tangent inputs register a zero-vector
            // default, and a failed read stops the solve.
            Vector3d tanStart = Vector3d.Unset;
            Vector3d tanEnd = Vector3d.Unset;
            if (!DA.GetData(2, ref tanStart)) return;
            if (!DA.GetData(3, ref tanEnd)) return;

            var ghpoints = new List<GH_Point>();
            if (!DA.GetDataList(0, ghpoints))
                return;

            var points = new List<Point3d>();
            foreach (GH_Point point in ghpoints)
            {
                // Null and invalid points are dropped before the count check.
                if (point == null) continue;
                if (!point.IsValid) continue;
                points.Add(point.Value);
            }

            // At least two valid points are required, otherwise a warning is shown and nothing is
            // output.
            if (points.Count < 2)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "曲线顶点不足");
                return;
            }

            // The knot style is fixed to Uniform, and the degree comes straight from D.
            Curve crv = Curve.CreateInterpolatedCurve(points, degree, CurveKnotStyle.Uniform, tanStart, tanEnd);
            if (crv != null)
            {
                DA.SetData(0, crv);
                double len = crv.GetLength();
                // An invalid length is output as 0.
                if (RhinoMath.IsValidDouble(len)) DA.SetData(1, len);
                else DA.SetData(1, 0.0);
                DA.SetData(2, crv.Domain);
            }
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.hidden; }
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{E8E00FBB-9710-4cfa-A60F-2AAE50B79D06}"); }
        }

        protected override Bitmap Icon
        {
            get { return CurveComponents.Properties.Resources.InterpCrvWithTangents_24x24; }
        }
    }

    /// <summary>
    /// Converts the component above into Component_InterpCurveWithTangents_OBSOLETEASWELL, linked
    /// by the two GUIDs.
    /// </summary>
    public class Component_InterpCurveWithTangentsUpgrader : IGH_UpgradeObject
    {
        public DateTime Version { get { return new DateTime(2012, 4, 2, 16, 20, 0); } }
        public Guid UpgradeFrom { get { return new Guid("{E8E00FBB-9710-4cfa-A60F-2AAE50B79D06}"); } }
        public Guid UpgradeTo { get { return new Guid("{50870118-BE51-4872-AB3C-410D79F2356E}"); } }

        public IGH_DocumentObject Upgrade(IGH_DocumentObject target, GH_Document document)
        {
            IGH_Component swap = GH_UpgradeUtil.SwapComponents((IGH_Component)target, UpgradeTo);
            // A failed swap returns null.
            if (swap == null)
                return null;

            // The old component registered four inputs (V, D, Ts, Te), while the target reads K at
            // index 4, so a K parameter is appended. Its persistent value of 0 maps to Uniform in
            // the target's switch, matching the knot style the old component always used.
            var prm = new Grasshopper.Kernel.Parameters.Param_Integer();
            prm.NickName = "K";
            prm.Name = "节点样式";
            prm.Description = "节点间距(0=均匀,1=弦长,2=弦长平方根)";
            prm.SetPersistentData(0);
            swap.Params.RegisterInputParam(prm);

            return swap;
        }
    }
}
