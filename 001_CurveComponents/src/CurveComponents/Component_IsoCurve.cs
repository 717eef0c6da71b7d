using System;

using GH_IO.Serialization;
using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using Rhino;
using Rhino.Geometry;

namespace CurveComponents
{
	/// <summary>
	/// Extracts the u and v iso-curves through a {uv} point. Trims are respected, so each direction
	/// can yield several pieces.
	/// </summary>
	public class Component_IsoCurve : GH_Component
	{
		/// <summary>
		/// Each implementation of GH_Component must provide a public 
		/// constructor without any arguments.
		/// Category represents the Tab in which the component will appear, 
		/// Subcategory the panel. If you use non-existing tab or panel names, 
		/// new tabs/panels will automatically be created.
		/// </summary>
		public Component_IsoCurve()
            : base("结构线", "Iso",
                   "构造曲面上的{uv}结构线",
                   "曲线", "Spline")
		{
		}

		/// <summary>
		/// Registers all the input parameters for this component.
		/// </summary>
		protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
		{
			pManager.AddSurfaceParameter("曲面", "S", "基准曲面", GH_ParamAccess.item);
			pManager.AddPointParameter("UV点", "uv", "曲面上用于提取结构线的{uv}坐标", GH_ParamAccess.item);
		}

		/// <summary>
		/// Registers all the output parameters for this component.
		/// </summary>
		protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
		{
			pManager.AddCurveParameter("U结构线", "U", "{u}向的结构线", GH_ParamAccess.list);
			pManager.AddCurveParameter("V结构线", "V", "{v}向的结构线", GH_ParamAccess.list);
		}

		/// <summary>
		/// This is the method that actually does the work.
		/// </summary>
		/// <param name="DA">The DA object can be used to retrieve data from input parameters and 
		/// to store data in output parameters.</param>
		protected override void SolveInstance(IGH_DataAccess DA)
		{
			GH_Surface srf = null;
			if (! DA.GetData(0, ref srf))
				return;

			Point3d _uv = Point3d.Unset;
			if (! DA.GetData(1, ref _uv))
				return;

			Curve[] crv0 = null;
			Curve[] crv1 = null;
			// For an invalid uv point both lists stay null, so the outputs are set empty along
			// with the error.
			if (!_uv.IsValid)
			{
				AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "UV坐标无效");
			}
			else
			{
				// Direction 0 takes the fixed v (Y) coordinate and direction 1 takes the fixed u
				// (X) coordinate, matching the U and V outputs.
				crv0 = srf.Face.TrimAwareIsoCurve(0, _uv.Y);
				crv1 = srf.Face.TrimAwareIsoCurve(1, _uv.X);
			}

			DA.SetDataList(0,crv0);
			DA.SetDataList(1,crv1);
		}

		/// <summary>
		/// Provides an Icon for the component.
		/// </summary>
		protected override System.Drawing.Bitmap Icon
		{
			get
			{
				return CurveComponents.Properties.Resources.IsoCurves_24x24;
			}
		}

		/// <summary>
		/// Each component must have a unique Guid to identify it. 
		/// It is vital this Guid doesn't change otherwise old ghx files 
		/// that use the old ID will partially fail during loading.
		/// </summary>
		public override Guid ComponentGuid
		{
			get { return new Guid("{D1D57181-D594-41e8-8EFB-041E29F8A5CA}"); }
		}

		public override GH_Exposure Exposure { get { return GH_Exposure.secondary | GH_Exposure.obscure; } }
	}
}
