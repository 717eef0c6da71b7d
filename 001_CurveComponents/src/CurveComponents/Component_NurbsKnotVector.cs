/*
 * Generates a Rhino-style knot vector of N+degree-1 values for a control point count N and a
 * degree, for use when building a curve from points and knots. An out-of-range degree is clamped
 * with a warning instead of being rejected. The knots are plain consecutive integers in the
 * periodic case and clamped uniform integers otherwise.
 */
using System;

using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Rhino;
using Rhino.Geometry;

namespace CurveComponents
{
	public class Component_NurbsKnotVector : GH_Component
	{
		public Component_NurbsKnotVector()
			: base("节点向量", "节点",
			"构造nurbs曲线节点向量。",
			"曲线","Spline")
		{
		}

		protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
		{
			pManager.AddIntegerParameter("总数", "N", "控制点数", GH_ParamAccess.item);
			pManager.AddIntegerParameter("阶数", "D", "曲线阶数。", GH_ParamAccess.item, 3);
			pManager.AddBooleanParameter("周期性", "P", "曲线周期性", GH_ParamAccess.item, false);
		}

		protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
		{
			pManager.AddNumberParameter("节点", "K", "Nurbs节点向量。", GH_ParamAccess.list);
		}

		protected override void SolveInstance(IGH_DataAccess DA)
		{
			int pts = 0;
			if( !DA.GetData(0, ref pts) ) return;

			int degree = 0;
			if( !DA.GetData(1, ref degree) ) return;

			bool bPeriodic = false;
			if( !DA.GetData(2, ref bPeriodic) ) return;
			// ---------------

			if (pts <2 )
			{
				this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "不能计算少于2个点的节点向量。");
				return;
			}

			if (degree <= 0)
			{
				this.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "阶数不能小于1");
				degree = 1;
			}

			if (degree > 11)
			{
				this.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "阶数不能大于11");
				degree = 11;
			}
			// This clamp comes last because N points support at most degree N-1; for example, N=2
			// with degree 3 becomes degree 1.
			if(degree>(pts-1))
			{
				this.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "阶数不能大于[PointCount-1]。");
				degree = pts-1;
			}
			// ---------------
			// Do the hard work...
			
			// Create knot-vector
			Double[] knots = new Double[degree + pts - 1];

			// Rhino knot vectors omit the superfluous end knots:
			// the start and the end knot have a multiplicity equal to the
			// degree.
			// http://en.wikipedia.org/wiki/NURBS#Knot_vector
			if (bPeriodic)
			{
				// Periodic knots are simply 0,1,2,...; for example, N=4 at degree 3 gives
				// 0,1,2,3,4,5.
				for (int i = 0; i < knots.Length; i++)
				{
					knots[i] = i;
				}
			}
			else
			{
				int k = 0;
				for (int i = 0; i < knots.Length; i++)
				{
					knots[i] = k;
					// k grows only between the first degree-1 knots and the last degree knots, so
					// each end value repeats degree times; for example, N=5 at degree 3 gives
					// 0,0,0,1,2,2,2.
					if (i > degree - 2 && i < knots.Length - degree)
						k++;
				}
			}
			
			DA.SetDataList(0, knots);
		}

		protected override System.Drawing.Bitmap Icon
		{
			get
			{
				return CurveComponents.Properties.Resources.KnotVector_24x24;
			}
		}

		public override GH_Exposure Exposure { get { return GH_Exposure.tertiary | GH_Exposure.obscure; } }

		public override Guid ComponentGuid
		{
			get { return new Guid("{846470BD-4918-4d00-9388-7E022B2CBA73}"); }
		}
	}
}
