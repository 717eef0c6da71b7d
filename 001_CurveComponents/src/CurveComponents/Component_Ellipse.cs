/*
 * Builds an ellipse on a plane from its X and Y radii and outputs the ellipse with its two foci.
 * The foci lie on the axis with the larger absolute radius, at distance √(a² − b²) either side of
 * the plane origin, and for equal radii both sit at the origin.
 */
using System;

using Grasshopper.Kernel;
using Rhino;
using Rhino.Geometry;

namespace CurveComponents
{
  public class Component_Ellipse : GH_Component
  {
	public Component_Ellipse() : base("椭圆", "椭圆", "创建一个由基准平面和两个半径定义的椭圆。", "曲线", "Primitive") { }

	#region Registration

	protected override void RegisterInputParams(GH_InputParamManager pManager)
	{
	  pManager.AddPlaneParameter("平面", "P", "椭圆的基准平面", GH_ParamAccess.item, Plane.WorldXY);
	  pManager.AddNumberParameter("半径1", "R1", "{x}向上的半径", GH_ParamAccess.item, 1.0);
	  pManager.AddNumberParameter("半径2", "R2", "{y}向上的半径", GH_ParamAccess.item, 1.0);
	}
	protected override void RegisterOutputParams(GH_OutputParamManager pManager)
	{
	  pManager.AddCurveParameter("椭圆", "E", "产生的椭圆", GH_ParamAccess.item);
	  pManager.AddPointParameter("焦点1", "F1", "第一焦点", GH_ParamAccess.item);
	  pManager.AddPointParameter("焦点2", "F2", "第二焦点", GH_ParamAccess.item);
	  pManager.HideParameter(1);
	  pManager.HideParameter(2);
	}

	public override GH_Exposure Exposure { get { return GH_Exposure.secondary | GH_Exposure.obscure; } }
	public override Guid ComponentGuid { get { return new Guid("{46B5564D-D3EB-4bf1-AE16-15ED132CFD88}"); } }

	protected override System.Drawing.Bitmap Icon
	{
	  get { return Properties.Resources.Ellipse_24x24; }
	}

	#endregion

	protected override void SolveInstance(IGH_DataAccess DA)
	{
	  Plane plane = Plane.Unset;
	  double r1 = double.NaN;
	  double r2 = double.NaN;

	  if (!DA.GetData(0, ref plane)) { return; }
	  if (!DA.GetData(1, ref r1)) { return; }
	  if (!DA.GetData(2, ref r2)) { return; }

	  if (!plane.IsValid) { return; }
	  if (!RhinoMath.IsValidDouble(r1)) { return; }
	  if (!RhinoMath.IsValidDouble(r2)) { return; }

	  // The ellipse is built from the radii as given, before the sign is dropped below.
	  Ellipse ellipse = new Ellipse(plane, r1, r2);

	  // Only absolute values are used for the foci, so a negative radius gives the same foci as
	  // its positive counterpart.
	  r1 = Math.Abs(r1);
	  r2 = Math.Abs(r2);

	  Point3d F1;
	  Point3d F2;
	  // Exact comparison: equal radii make a circle, whose two foci coincide at the centre.
	  if (r1 == r2)
	  {
		// Special case for circles ...
		F1 = plane.Origin;
		F2 = F1;
	  }
	  else
	  {
		// These are the distances from the origin to the axis ends, measured through the plane's
		// own axes.
		double halfc1 = plane.Origin.DistanceTo(plane.PointAt(r1, 0.0));
		double halfc2 = plane.Origin.DistanceTo(plane.PointAt(0.0, r2));

		if (r1 > r2)
		{
		  // Ellipse is major on the x-Axis
		  // Calculate the Foci for the major axis
		  double fociDist = Math.Sqrt(halfc1 * halfc1 - halfc2 * halfc2);
		  F1 = plane.PointAt(-fociDist, 0.0);
		  F2 = plane.PointAt(fociDist, 0.0);
		}
		else
		{
		  // Ellipse is major on the Y-Axis
		  // Calulate the Foci for the Y-Axis
		  double fociDist = Math.Sqrt(halfc2 * halfc2 - halfc1 * halfc1);
		  // Here F1 lies on the positive Y side, whereas in the X case F1 is on the negative side.
		  F1 = plane.PointAt(0.0, fociDist);
		  F2 = plane.PointAt(0.0, -fociDist);
		}
	  }

	  // Data Access
	  DA.SetData(0, ellipse);
	  DA.SetData(1, F1);
	  DA.SetData(2, F2);
	}
  }
}
