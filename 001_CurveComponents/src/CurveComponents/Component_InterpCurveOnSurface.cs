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
	/// Interpolates a curve through {uv} parameter points on a surface. Only the X and Y of each
	/// input point are used, as u and v.
	/// </summary>
	public class Component_InterpCurveOnSurface : GH_Component
	{
		/// <summary>
		/// Each implementation of GH_Component must provide a public 
		/// constructor without any arguments.
		/// Category represents the Tab in which the component will appear, 
		/// Subcategory the panel. If you use non-existing tab or panel names, 
		/// new tabs/panels will automatically be created.
		/// </summary>
		public Component_InterpCurveOnSurface()
			: base("曲面上曲线", "CrvSrf", "通过曲面上的一组点创建一个内插点曲线。", "曲线", "Spline")
		{
		}

		/// <summary>
		/// Registers all the input parameters for this component.
		/// </summary>
		protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
		{
			pManager.AddSurfaceParameter("曲面", "S", "基准曲面", GH_ParamAccess.item);
			pManager.AddPointParameter("UV坐标", "uv", "内插点的{UV}坐标", GH_ParamAccess.list);
			pManager.AddBooleanParameter("封闭", "C", "封闭曲线", GH_ParamAccess.item, false);
			pManager.HideParameter(0);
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
			// 1st get the input data which is the surface object
			Surface srf = null;
			if (! DA.GetData(0, ref srf))
				return;

			bool bClosed = false;
			// The closed flag has a default value, so this only fails when the data itself cannot
			// be read.
			if (! DA.GetData(2, ref bClosed))
				return;
			
			// 2nd, get the input the {UV} points and create a curve from these points.
			List<GH_Point> lUV = new List<GH_Point>();
			if (!DA.GetDataList(1, lUV))
				return;

			RhinoList<Point2d> uvCrv = new RhinoList<Point2d>();

			foreach (var ghuv in lUV) {
				if (ghuv != null && ghuv.IsValid)
				{
					Point3d _pt = ghuv.Value;
					uvCrv.Add(new Point2d(_pt.X,_pt.Y));
				}
			}

			// At least two usable uv points are needed.
			if( uvCrv.Count < 2 )
			{
				this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error,"曲线点数不足");
				return;
			}
			
			// closed curve
			if (bClosed) {
				// If the ends are apart, the first point is appended to close the loop. If they
				// are within 1e-12, the last point is snapped onto the first instead, so the list
				// does not end with two coincident points.
				if (uvCrv.First.DistanceTo(uvCrv.Last) > 1.0E-12)
					uvCrv.Add (uvCrv.First);
				else
					uvCrv.Last = uvCrv.First;
			}
			
			// Do the hard work...
			var crv2d = srf.InterpolatedCurveOnSurfaceUV(uvCrv, Grasshopper.Kernel.GH_Component.DocumentTolerance());
			
			// The set the 2d curve on surface output
			if (crv2d != null)
			{				
				// Same order as above
				DA.SetData(0, crv2d);
				
				// Length of NURBS curve need return as well
				var _len = crv2d.GetLength();
				
				// An invalid length is reported as 0 rather than left empty.
				if (RhinoMath.IsValidDouble(_len))
					DA.SetData(1, _len);
				else
					DA.SetData(1, 0.0);
				
				DA.SetData(2, crv2d.Domain);
			}
			else
			{
				// Interpolation failure is reported as an error and no outputs are set.
				this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error,"曲面上曲线内插失败");
			}
		}

		/// <summary>
		/// Provides an Icon for the component.
		/// </summary>
		protected override System.Drawing.Bitmap Icon
		{
			get
			{
				return CurveComponents.Properties.Resources.CrvOnSrf_24x24;
			}
		}

		/// <summary>
		/// Each component must have a unique Guid to identify it. 
		/// It is vital this Guid doesn't change otherwise old ghx files 
		/// that use the old ID will partially fail during loading.
		/// </summary>
		public override Guid ComponentGuid
		{
			get { return new Guid("{FFE2DBED-9B5D-4f91-8FE3-10C8961AC2F8}"); }
		}

		public override GH_Exposure Exposure { get { return GH_Exposure.secondary | GH_Exposure.obscure; } }
	}
}
