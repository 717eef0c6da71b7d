/*
 * Cuts out the part of a curve that lies within a given parameter interval, after putting the
 * interval in increasing order and clamping it to the curve's domain.
 */
using System;
using System.Drawing;

using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;

using Rhino;
using Rhino.Geometry;

namespace CurveComponents
{
    public class Component_SubCurve : GH_Component
    {
        public Component_SubCurve() : base(
		  "子曲线", "SubCrv",
		  "从基准曲线的子区间构造曲线",
		  "曲线","Spline")
        {
        }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
			pManager.AddCurveParameter("基准曲线", "C", "基准曲线", GH_ParamAccess.item);
			pManager.AddIntervalParameter("区间", "D", "要抽出的子区间", GH_ParamAccess.item);
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
			pManager.AddCurveParameter("曲线", "C", "产生的子曲线", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
			Curve crv = null;
			Interval dom = Interval.Unset;

			if( !DA.GetData(0, ref crv) ) return;
			if( !DA.GetData(1, ref dom) ) return;

			if (! dom.IsValid)
				return;

			// A reversed interval such as [5,2] becomes [2,5], so the sub-curve keeps the base
			// curve's direction.
			dom.MakeIncreasing();
			// Clamping keeps Trim inside the domain; for example, domain [0,10] with [-2,4] trims
			// to [0,4].
			if (dom.T0 < crv.Domain.Min)
				dom.T0 = crv.Domain.Min;
			if (dom.T1 > crv.Domain.Max)
				dom.T1 = crv.Domain.Max;

			// 提取子曲线...
			Curve subCurve = crv.Trim(dom);
			// A null or invalid result from Trim ends the solve with an error and no output.
			if( null == subCurve || !subCurve.IsValid )
			{
				AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "提取子曲线失败");
				return;
			}

			DA.SetData(0,subCurve);
        }

        protected override Bitmap Icon
        {
            get { return CurveComponents.Properties.Resources.SubCurve_24x24; }
        }

		public override GH_Exposure Exposure { get { return GH_Exposure.secondary | GH_Exposure.obscure; } }

        public override Guid ComponentGuid
        {
            get { return new Guid("{429CBBA9-55EE-4e84-98EA-876C44DB879A}"); }
        }
    }
}
