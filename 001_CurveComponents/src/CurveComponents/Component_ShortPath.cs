/*
 * Finds a shortest path along a surface between two points. Each point is first pulled to its
 * nearest surface parameters, and the surface is then asked for the short path between those
 * parameter pairs at document tolerance. Missing or invalid inputs end the solve silently, while a
 * failed path gives an error.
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
    public class Component_ShortPath : GH_Component
    {
        public Component_ShortPath() : base(
		  "测地线", "Geodesic",
		  "于两点间构造曲面测地线。",
		  "曲线","Spline")
        {
        }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
			pManager.AddSurfaceParameter("曲面", "S", "用于测地线的基准曲面", GH_ParamAccess.item);
			pManager.AddPointParameter("始端", "S", "测地线的终点", GH_ParamAccess.item);
			pManager.AddPointParameter("末端", "E", "测地线的起点", GH_ParamAccess.item);
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
			pManager.AddCurveParameter("测地线", "G", "曲面测地线", GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
			Surface srf = null;
			if (! DA.GetData(0, ref srf))
				return;

			Point3d poin0 = Point3d.Unset;
			Point3d poin1 = Point3d.Unset;
			
			if( !DA.GetData(1, ref poin0) )return;
			if( !DA.GetData(2, ref poin1) )return;

			if( !poin0.IsValid ) return;
			if( !poin1.IsValid ) return;

			double u=0.0, v=0.0;
			// The points need not lie on the surface, because the path joins their closest surface
			// points; u and v are reused for both lookups.
			srf.ClosestPoint( poin0, out u, out v );
			Point2d pt = new Point2d( u, v );
			
			srf.ClosestPoint( poin1, out u, out v );
			Point2d ptb = new Point2d( u, v );

			// ShortPath works in the surface's parameter space, which is why 2D points are passed.
			Curve path = srf.ShortPath(pt,ptb,GH_Component.DocumentTolerance());
			if( null == path )
			{
				AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "测地线解算失败");
				return;
			}

			DA.SetData(0,path);
        }

        protected override Bitmap Icon
        {
            get { return CurveComponents.Properties.Resources.ShortPath_24x24; }
        }

		public override GH_Exposure Exposure { get { return GH_Exposure.secondary | GH_Exposure.obscure; } }

        public override Guid ComponentGuid
        {
            get { return new Guid("{CE5963B4-1CEA-4f71-ACD2-A3C28AB85662}"); }
        }
    }
}
