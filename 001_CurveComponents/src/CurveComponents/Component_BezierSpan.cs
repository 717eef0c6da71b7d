/*
 * Builds a single cubic Bezier span from two end points and two tangent vectors, then outputs the
 * curve, its length and its parameter domain. Grasshopper calls SolveInstance once for each set of
 * inputs. The four inputs are read in registration order, and any missing or invalid one ends the
 * solve with no output.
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
    public class Component_BezierSpan : GH_Component
    {
        public Component_BezierSpan() : base(
		  "贝塞尔跨度", "BzSpan",
		  "从端点和切线构造贝塞尔跨度",
		  "曲线","Spline")
        {
        }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
	        pManager.AddPointParameter("起点", "A", "曲线起始", GH_ParamAccess.item);
			pManager.AddVectorParameter("起切线", "At", "起始处切线", GH_ParamAccess.item);
			pManager.AddPointParameter("终点", "B", "曲线末尾", GH_ParamAccess.item);
			pManager.AddVectorParameter("终切线", "Bt", "末尾处切线", GH_ParamAccess.item);
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
			pManager.AddCurveParameter("曲线", "C", "产生的贝塞尔跨度", GH_ParamAccess.item);
			pManager.AddNumberParameter("长度", "L", "曲线长度", GH_ParamAccess.item);
			pManager.AddIntervalParameter("区间", "D", "曲线区间", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
			Point3d poin0 = Point3d.Unset;
			Vector3d vect0 = Vector3d.Unset;
			Point3d poin1 = Point3d.Unset;
			Vector3d vect1 = Vector3d.Unset;

			if( !DA.GetData(0, ref poin0) )return;
			if( !DA.GetData(1, ref vect0) )return;
			if( !DA.GetData(2, ref poin1) )return;
			if( !DA.GetData(3, ref vect1) )return;

			if( !poin0.IsValid ) return;
			if( !vect0.IsValid ) return;
			if( !poin1.IsValid ) return;
			if( !vect1.IsValid ) return;

			// Degree 3 with 4 control points gives exactly one Bezier span. The inner control
			// points are the end points offset by their tangents; for example, A=(0,0,0) and
			// At=(1,0,0) put the second point at (1,0,0), so the start derivative is 3*At.
			NurbsCurve nurbsCurve = new NurbsCurve(3, 4);
			nurbsCurve.Points[0] = new ControlPoint(poin0);
			nurbsCurve.Points[1] = new ControlPoint(poin0+vect0);
			// Bt is added to B, so the end derivative is 3*(B-(B+Bt)) = -3*Bt, and the curve
			// arrives travelling against the direction of Bt.
			nurbsCurve.Points[2] = new ControlPoint(poin1+vect1);
			nurbsCurve.Points[3] = new ControlPoint(poin1);
			// Uniform clamped knots for 4 points at degree 3 are 0,0,0,1,1,1, which gives the
			// domain [0,1] that output D reports.
			nurbsCurve.Knots.CreateUniformKnots(1);

			if( nurbsCurve.IsValid )
			{
				// Same order as above
				DA.SetData(0, nurbsCurve);
				double len = nurbsCurve.GetLength();

				// A length that is not a valid double is output as 0, so L gets a value whenever C
				// is set.
				if( RhinoMath.IsValidDouble(len) )
					DA.SetData(1, len);
				else
					DA.SetData(1, 0.0);

				DA.SetData(2, nurbsCurve.Domain);
			}
        }

        protected override Bitmap Icon
        {
            get { return CurveComponents.Properties.Resources.BezierCurve_24x24; }
        }

		public override GH_Exposure Exposure { get { return GH_Exposure.primary; } }

        public override Guid ComponentGuid
        {
            get { return new Guid("{30CE59CE-22A1-49ee-9E21-E6D16B3684A8}"); }
        }
    }
}
