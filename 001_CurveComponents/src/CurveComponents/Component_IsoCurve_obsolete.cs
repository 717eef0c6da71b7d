using System;

using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;

using Rhino;
using Rhino.Geometry;

namespace CurveComponents
{
	/// <summary>
	/// 提取曲面[UV]结构线
	/// </summary>
	public class Component_IsoCurve_OBSOLETE : GH_Component
	{
		public Component_IsoCurve_OBSOLETE()
            : base("结构线", "Iso",
                   "创建曲面上的{uv}结构线",
                   "曲线", "Spline")
		{
		}

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
			pManager.AddSurfaceParameter("曲面", "S", "基准曲面", GH_ParamAccess.item );
            pManager.AddPointParameter("UV点", "uv", "曲面上用于提取结构线的{uv}坐标", GH_ParamAccess.item);
		}

		/// <summary>
		/// Registers all the output parameters for this component.
		/// </summary>
        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
		{
			pManager.AddCurveParameter("U结构线", "U", "{u}向的结构线", GH_ParamAccess.item );
			pManager.AddCurveParameter("V结构线", "V", "{v}向的结构线", GH_ParamAccess.item );
		}

		/// <summary>
		/// This is the method that actually does the work.
		/// </summary>
		/// <param name="DA">The DA object can be used to retrieve data from input parameters and 
		/// to store data in output parameters.</param>
        protected override void SolveInstance(IGH_DataAccess DA)
		{
			GH_Surface srf = null;
			if( !DA.GetData(0, ref srf) )return;

			Point3d _uv = Point3d.Unset;
			if( !DA.GetData(1, ref _uv) )return;
			if (!_uv.IsValid)
				return;
			
			// IsoCurve direction 0 runs along u at a fixed v, so it takes the Y (v) coordinate.
			// Direction 1 takes the X (u) coordinate.
			Curve crv0 = srf.Face.IsoCurve(0, _uv.Y);
			Curve crv1 = srf.Face.IsoCurve(1, _uv.X);
			
			// Each direction is output independently, so one can succeed while the other stays
			// empty.
			if (crv0 != null)
			{
				DA.SetData(0, crv0);
			}
			if (crv1 != null)
			{
				DA.SetData(1, crv1);
			}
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
			get { return new Guid("{21CA41EE-BC18-4ac8-BA20-713E7EDF541E}"); }
		}
        public override GH_Exposure Exposure
        {
            get
            {
                // Kept hidden so existing files using this component's Guid still load, while it
                // stays out of the toolbar.
                return GH_Exposure.hidden;
            }
        }
    }
}
