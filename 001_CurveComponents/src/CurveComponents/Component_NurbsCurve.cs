/*
 * Assembles a NURBS curve directly from control points, optional weights and a Rhino-style knot
 * vector, and derives the degree from how many knots are given. Counts are checked before the
 * curve is created. The weights and knots are then written over the defaults that
 * NurbsCurve.Create sets up. Rhino's validity check is the last gate before the curve, its length
 * and its domain are output.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;

using Rhino;
using Rhino.Geometry;

namespace CurveComponents
{
    /// <summary>
    /// 用控制点创建Nurbs曲线
    /// </summary>
    public class Component_NurbsCurve : GH_Component
    {
        public Component_NurbsCurve() : base(
		  "Nurbs曲线PWK", "NurbCrv",
		  "从控制点、权重和节点来构造nurbs曲线。",
		  "曲线","Spline")
        {
        }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddPointParameter("点", "P", "曲线控制点", GH_ParamAccess.list);
            pManager.AddNumberParameter("权重", "W", "(可选)控制点权重", GH_ParamAccess.list);
			pManager.AddNumberParameter("节点", "K", "Nurbs节点向量", GH_ParamAccess.list);

			pManager[1].Optional = true;
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
			pManager.AddCurveParameter("曲线", "C", "产生的nurbs曲线", GH_ParamAccess.item);
			pManager.AddNumberParameter("长度", "L", "曲线长度", GH_ParamAccess.item);
			pManager.AddIntervalParameter("区间", "D", "曲线区间", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {

			List<Point3d> pts = new List<Point3d>();
			if( !DA.GetDataList<Point3d>(0, pts) ) return;

			List<double> wts = new List<double>();
			// The result of this read is ignored, so an unconnected weight input leaves the list
			// empty instead of ending the solve.
			DA.GetDataList(1, wts);

			List<double> knots = new List<double>();
			if( !DA.GetDataList(2, knots) ) return;

			int n = pts.Count;
			// 控制点数量验证
			if (n < 2)
			{
				this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "nurbs曲线的控制点数不足");
				return;
			}

			// 权值验证/调整
			if (wts.Count == 0) {
				// With no weights the curve is non-rational, because every weight becomes 1.0.
				for (int i = 0; i < n; i++)
					wts.Add (1.0);
			}

			if (n != wts.Count) {
				this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "你必须提供等量的权重和控制点数");
				return;
			}

			// 计算阶数
			int degree = knots.Count-n+1;
			// Rhino stores n+degree-1 knots, so degree = knots-n+1. For example, 4 points with 6
			// knots give degree 3, while 4 points with 3 knots give 0 and are rejected.
			if (degree <=0 || degree > 11) {
				this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "此曲线无有效的阶数");
				return;
			}

			// 创建NURBS曲线
			NurbsCurve crv = NurbsCurve.Create (false, degree, pts);

			// A curve from Create has n control points and n+degree-1 knots, the same counts as
			// pts and knots, so the loops below index both lists within range.
			if (null == crv) {
				this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Nurbs曲线无效");
				return;
			}

			// 设置权值
			for (int i = 0; i < crv.Points.Count; i++)
				crv.Points [i] = new ControlPoint (pts [i], wts [i]);

			// 设置节点
			for (int i = 0; i < crv.Knots.Count; i++)
				crv.Knots [i] = knots [i];

			// The user's knots replace the generated ones without checks here, so a knot vector
			// that Rhino does not accept leaves the curve invalid and is reported.
			if (! crv.IsValid) {
				this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Nurbs曲线无效");
				return;
			}
			
			DA.SetData(0,crv);
			
			double len = crv.GetLength();
			if( RhinoMath.IsValidDouble(len) )
				DA.SetData(1, len);
			else
				DA.SetData(1, 0.0);
			
			DA.SetData(2, crv.Domain);
			
        }

        protected override Bitmap Icon
        {
            get { return CurveComponents.Properties.Resources.NurbsCurveEx_24x24; }
        }

		public override GH_Exposure Exposure { get { return GH_Exposure.tertiary | GH_Exposure.obscure; } }

        public override Guid ComponentGuid
        {
            get { return new Guid("{1F8E1FF7-8278-4421-B39D-350E71D85D37}"); }
        }
    }
}
