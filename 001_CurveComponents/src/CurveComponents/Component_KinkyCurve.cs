using System;
using System.Collections.Generic;

using GH_IO.Serialization;
using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using Rhino;
using Rhino.Geometry;
using Rhino.Collections;

namespace CurveComponents
{
	/// <summary>
	/// Splits the input points into runs wherever the turn between consecutive segments reaches the
	/// angle threshold, interpolates each run separately and joins them into one polycurve, so the
	/// sharp corners stay sharp.
	/// </summary>
	public class Component_KinkyCurve : GH_Component
	{
		/// <summary>
		/// Each implementation of GH_Component must provide a public 
		/// constructor without any arguments.
		/// Category represents the Tab in which the component will appear, 
		/// Subcategory the panel. If you use non-existing tab or panel names, 
		/// new tabs/panels will automatically be created.
		/// </summary>
		public Component_KinkyCurve()
			: base("锐角曲线", "KinkCrv", "通过一组具有锐角阈值的点构造内插点曲线。", "曲线", "Spline")
		{
		}

		/// <summary>
		/// Registers all the input parameters for this component.
		/// </summary>
		protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
		{
			pManager.AddPointParameter("顶点", "V", "内插点", GH_ParamAccess.list);
			pManager.AddIntegerParameter("阶数", "D", "曲线阶数", GH_ParamAccess.item, 3);
			pManager.AddNumberParameter("角度", "A", "锐角阈值(弧度)", GH_ParamAccess.item, Math.PI/18.0);
		}

		/// <summary>
		/// Registers all the output parameters for this component.
		/// </summary>
		protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
		{
			pManager.AddCurveParameter("曲线", "C", "产生的nurbs曲线", GH_ParamAccess.item);
			pManager.AddNumberParameter("长度", "L", "曲线长度", GH_ParamAccess.item);
			pManager.AddIntervalParameter("区间", "D", "曲线区间", GH_ParamAccess.item);
		}

		/// <summary>
		/// This is the method that actually does the work.
		/// </summary>
		/// <param name="DA">The DA object can be used to retrieve data from input parameters and 
		/// to store data in output parameters.</param>
		protected override void SolveInstance(IGH_DataAccess DA)
		{
			int degree = 0;
			double tol = double.NaN;
			if( !DA.GetData(1, ref degree) )return;
			if( !DA.GetData(2, ref tol) )return;
			// Degrees outside 1 to 11 are rejected rather than clamped.
			if (degree < 1 || degree > 11)
			{
				AddRuntimeMessage(GH_RuntimeMessageLevel.Error, String.Format("无效的曲线阶数({0})",degree));
				return;
			}

			if (!RhinoMath.IsValidDouble(tol) )
			{
				AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "锐角阈值不是有效数值");
				return;
			}



			List<GH_Point> pts = new List<GH_Point>();
			if( !DA.GetDataList(0, pts) )return;

			// Null or invalid points are dropped, so the count check below applies to the usable
			// points only.
			List<Point3d> _pts = new List<Point3d>();
			foreach (GH_Point _pt in pts) {
				if (_pt != null && _pt.IsValid)
				{
					_pts.Add(_pt.Value);
				}
			}

			if (_pts.Count < 2)
			{
				AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "曲线顶点不足");
				return;
			}
			
			// Do the hard work...
			PolyCurve polycrv = new PolyCurve();
			// A null list means a new run starts, and an unset dir0 means the run has only one
			// point so far.
			Point3dList workingpts = null;
			Vector3d dir0 = Vector3d.Unset;
			for (int i = 0; i < _pts.Count; i++)
			{
				if (null == workingpts) {
					workingpts = new Point3dList();
					workingpts.Add(_pts[i]);
				}
				else if( !dir0.IsValid ) {
					workingpts.Add( _pts[i] );
					dir0 = _pts[i]-_pts[i-1];
					dir0.Unitize();
				}
				else {
					Vector3d dir1 = _pts[i]-_pts[i-1];
					dir1.Unitize();

					// The dot product of two unit vectors can drift just past ±1 through rounding,
					// and Math.Acos returns NaN there, so it is clamped first.
					double d = dir1*dir0;
					if (d < -1.0) d = -1.0;
					if (d >  1.0) d =  1.0;

					double angle = Math.Acos(d);
					// Example: with the default threshold of PI/18 (10 degrees), a 5 degree turn
					// extends the run and a 30 degree turn ends it.
					if (angle < tol) {
						dir0 = dir1;
						workingpts.Add( _pts[i] );
					}
					else {
						Curve crv = Curve.CreateInterpolatedCurve(workingpts,degree);
						if( null != crv ) polycrv.Append( crv );
						dir0 = Vector3d.Unset;
						workingpts = null;
						// Steps back two so the next pass, after i++, revisits the previous point;
						// the corner point then starts the new run and both runs share it.
						i -= 2;
					}
				}
			}
			// A trailing run of a single point is not interpolated.
			if( null != workingpts && workingpts.Count > 1 ) {
				Curve crv = Curve.CreateInterpolatedCurve(workingpts,degree);
				if( null != crv ) polycrv.Append( crv );
			}

			// Nothing is output if every interpolation failed.
			if (polycrv.SegmentCount == 0)
			{
				return;
			}

			DA.SetData(0, polycrv);

			double len = polycrv.GetLength();
			// The length output is left empty when the length is not a valid number.
			if (RhinoMath.IsValidDouble(len) )
				DA.SetData(1, len);

			DA.SetData(2, polycrv.Domain);
		}

		/// <summary>
		/// Provides an Icon for the component.
		/// </summary>
		protected override System.Drawing.Bitmap Icon
		{
			get
			{
				return CurveComponents.Properties.Resources.KinkyCurve_24x24;
			}
		}

		/// <summary>
		/// Each component must have a unique Guid to identify it. 
		/// It is vital this Guid doesn't change otherwise old ghx files 
		/// that use the old ID will partially fail during loading.
		/// </summary>
		public override Guid ComponentGuid
		{
			get { return new Guid("{6F0993E8-5F2F-4fc0-BD73-B84BC240E78E}"); }
		}

		public override GH_Exposure Exposure { get { return GH_Exposure.primary | GH_Exposure.obscure; } }
	}
}
