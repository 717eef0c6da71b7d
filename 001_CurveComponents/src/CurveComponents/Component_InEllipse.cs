/*
 * Builds the Steiner inellipse of a triangle by mapping a known circle through affine transforms.
 * A reference equilateral triangle with base 0 to 1 on the X axis and height √0.75 has its
 * inscribed circle at (0.5, b) with radius b. Scaling, shearing and a change of basis carry that
 * triangle onto A, B, C, and the same transforms turn the circle into the ellipse.
 */
using System;

using Grasshopper.Kernel;
using Rhino.Geometry;
using Grasshopper.Kernel.Types;

namespace CurveComponents
{
  public class Component_InEllipse : GH_Component
  {
	public Component_InEllipse() : base("内切椭圆", "内切椭圆", "创建一个三角形的内切椭圆(Steiner椭圆)。", "曲线", "Primitive") { }

	#region Registration

	protected override void RegisterInputParams(GH_InputParamManager pManager)
	{
	  pManager.AddPointParameter("角A", "A", "三角形的第一个角", GH_ParamAccess.item);
	  pManager.AddPointParameter("角B", "B", "三角形的第二个角", GH_ParamAccess.item);
	  pManager.AddPointParameter("角C", "C", "三角形的第三个角", GH_ParamAccess.item);
	}
	protected override void RegisterOutputParams(GH_OutputParamManager pManager)
	{
	  pManager.AddCurveParameter("椭圆", "E", "产生的椭圆", GH_ParamAccess.item);
	  pManager.AddPlaneParameter("平面", "P", "椭圆平面", GH_ParamAccess.item);

	  pManager.HideParameter(1);
	}

	public override GH_Exposure Exposure { get { return GH_Exposure.secondary | GH_Exposure.obscure; } }
	public override Guid ComponentGuid { get { return new Guid("{679A9C6A-AB97-4c20-B02C-680F9A9A1A44}"); } }

	protected override System.Drawing.Bitmap Icon
	{
	  get { return Properties.Resources.SteinerEllipse_24x24; }
	}

	#endregion

	protected override void SolveInstance(IGH_DataAccess DA)
	{
	  Point3d A = Point3d.Unset;
	  Point3d B = Point3d.Unset;
	  Point3d C = Point3d.Unset;

	  if (!DA.GetData(0, ref A)) { return; }
	  if (!DA.GetData(1, ref B)) { return; }
	  if (!DA.GetData(2, ref C)) { return; }

	  if (!A.IsValid) { return; }
	  if (!B.IsValid) { return; }
	  if (!C.IsValid) { return; }

	  Line baseLine = new Line(A, B);
	  Plane trianglePlane = new Plane(A, B, C);

	  double base_length = baseLine.Length;
	  double height = baseLine.DistanceTo(C, false);

	  double u = baseLine.ClosestParameter(C);
	  // Turns C's foot parameter on AB into an offset from the base midpoint, e.g. base 4 and
	  // parameter 0.25 give u = −1.
	  u = (u - 0.5) * base_length;

	  // Scales the reference base to the real base length and its height √0.75 to the real height;
	  // the zero Z factor flattens onto the XY plane.
	  Transform xScale = Transform.Scale(Plane.WorldXY, base_length, height / Math.Sqrt(0.75), 0);
	  // Shifts x by (u / height) · y, so the apex at y = height moves sideways by u, above C's
	  // foot point.
	  Transform xShear = Transform.Shear(Plane.WorldXY, new Vector3d(1.0, 0.0, 0.0), new Vector3d(u / height, 1.0, 0.0), new Vector3d(0.0, 0.0, 1.0));
	  // Maps the world XY frame onto the triangle's plane, whose origin is A and whose X axis runs
	  // toward B.
	  Transform xChBasis = Transform.ChangeBasis(trianglePlane, Plane.WorldXY);

	  // b = tan(30°) / 2, about 0.2887, the inradius of the reference triangle with unit base.
	  double b = Math.Tan(0.5 * Math.PI / 3) / 2.0;
	  Circle c1 = new Circle(new Point3d(0.5, b, 0.0), b);

	  // Converted to NURBS first because the scale and shear make the circle non-circular.
	  Curve ellipse = new ArcCurve(c1).ToNurbsCurve();
	  ellipse.Transform(xScale);
	  ellipse.Transform(xShear);
	  ellipse.Transform(xChBasis);

	  DA.SetData(0, new GH_Curve(ellipse));
	  DA.SetData(1, new GH_Plane(trianglePlane));
	}
  }
}
