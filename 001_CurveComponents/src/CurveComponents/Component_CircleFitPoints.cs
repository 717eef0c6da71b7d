/*
 * Fits a circle to a list of points and reports its radius and the largest distance of any point
 * from it. SolveInstance drops null and invalid points, then FitCircle picks a method by count:
 * fewer than two points fail, two give the circle whose diameter joins them, three give the circle
 * through them, and more intersect a best-fit plane with a best-fit sphere. Each helper either
 * fills the out circle and returns true, or adds a warning and returns false, in which case
 * SolveInstance sets no outputs.
 */
using System;
using System.Drawing;
using System.Collections.Generic;

using Grasshopper.Kernel;
using Rhino.Geometry;
using Rhino.Geometry.Intersect;

using Grasshopper.Kernel.Types;

	namespace CurveComponents
	{
	  public class Component_CircleFitPoints : GH_Component
	  {
		public Component_CircleFitPoints() : base("圆拟合", "FCircle", "将圆拟合一组点。", "曲线", "Primitive") { }

		#region Registration

		protected override void RegisterInputParams(GH_InputParamManager pManager)
		{
			pManager.AddPointParameter("点", "P", "要拟合的点", GH_ParamAccess.list);
		}
		protected override void RegisterOutputParams(GH_OutputParamManager pManager)
		{
			pManager.AddCircleParameter("圆", "C", "产生的圆", GH_ParamAccess.item);
			pManager.AddNumberParameter("半径", "R", "圆半径", GH_ParamAccess.item);
			pManager.AddNumberParameter("偏差", "D", "圆与点之间的最大距离", GH_ParamAccess.item);
		}

		public override GH_Exposure Exposure { get { return GH_Exposure.secondary | GH_Exposure.obscure; } }
		public override Guid ComponentGuid { get { return new Guid("{BE52336F-A2E1-43b1-B5F5-178BA489508A}"); } }

		protected override Bitmap Icon
		{
			get { return Properties.Resources.FitCircleToPoints_24x24; }
		}

		#endregion

		protected override void SolveInstance(IGH_DataAccess access)
		{
		  List<GH_Point> pts = new List<GH_Point>();
		  if (!access.GetDataList(0, pts)) { return; }

			List<Point3d> points = new List<Point3d>(pts.Count);
			foreach (var pt in pts)
			{
				// Invalid and null items are skipped rather than rejected, so the count used to
				// pick a fitting method is the count of usable points.
				if (pt != null && pt.IsValid) { points.Add(pt.Value); }
			}

		  Circle circle;

		  // Coincident points are only looked for in the two- and three-point cases; four or more
		  // points go straight to the plane and sphere fit.
		  if (!FitCircle(points.ToArray(), out circle)) { return; }

		  double deviation = 0;
		  foreach (var point in points)
		  {
			// Measured in 3D from the centre, so a point lifted off the circle's plane counts only
			// through its change of distance to the centre, not its distance to the circle curve.
			double dev = Math.Abs(point.DistanceTo(circle.Center) - circle.Radius);
			if (dev > deviation) { deviation = dev; }
		  }

		  // Deviations below 1e-16 are reported as exactly 0.
		  if (deviation < 1e-16)
		  {
			deviation = 0;
		  }

		  access.SetData(0, circle);
		  access.SetData(1, circle.Radius);
		  access.SetData(2, deviation);
		}

		bool FitCircle(Point3d[] points, out Circle circle)
		{
		  switch (points.Length)
		  {
		  case 0:
		  case 1:
			return FitCircleTooFew(points, out circle);
		  case 2:
			return FitCircle2(points, out circle);
		  case 3:
			return FitCircle3(points, out circle);
		  default:
			return FitCircleN(points, out circle);
		  }
		}

		bool FitCircleTooFew(Point3d[] points, out Circle circle)
		{
		  AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "至少需要两个有效的不同点。");
		  circle = Circle.Unset;
		  return false;
		}

		bool FitCircle2(Point3d[] points, out Circle circle)
		{
		  // Exact equality is used, so two points that differ by any amount count as distinct.
		  if (points[0].Equals(points[1])) { return FitCircleTooFew(points, out circle); }

		  // for now we just fit a circle with diameter between points
		  Vector3d line = points[1] - points[0];
		  // The midpoint is the centre and half the separation is the radius, e.g. (0,0,0) and
		  // (4,0,0) give centre (2,0,0) and radius 2.
		  Point3d center = 0.5 * points[0] + 0.5 * points[1];
		  double radius = 0.5 * line.Length;
		  Vector3d normal = line;
		  normal.Unitize();
		  Plane P = new Plane(center, Vector3d.XAxis, Vector3d.YAxis);
		  // If the line between the points is horizontal, the world XY plane through the midpoint
		  // already holds both points; otherwise the plane is rotated so its X axis runs along the
		  // line, which puts both points on the circle.
		  if (Math.Abs(normal.Z) > 1e-16)
		  {
			Transform xform = Transform.Rotation(Vector3d.XAxis, line, center);
			P.Transform(xform);
		  }

		  circle = new Circle(P, radius);
		  return true;
		}

		bool FitCircle3(Point3d[] points, out Circle circle)
		{
		  // Any coincident pair reduces to the two-point case with the two distinct points; if all
		  // three coincide, FitCircle2 gets equal points and warns.
		  if (points[0].Equals(points[1])) { return FitCircle2(new[] { points[0], points[2] }, out circle); }
		  if (points[0].Equals(points[2])) { return FitCircle2(new[] { points[0], points[1] }, out circle); }
		  if (points[1].Equals(points[2])) { return FitCircle2(new[] { points[0], points[1] }, out circle); }

		  circle = new Circle(points[0], points[1], points[2]);
		  // Collinear points yield an invalid circle and end here with a warning.
		  if (circle.IsValid) { return true; }

		  AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无法以这三点拟合圆。");
		  return false;
		}

		bool FitCircleN(Point3d[] points, out Circle circle)
		{
		  Plane plane;
		  if (Plane.FitPlaneToPoints(points, out plane) == PlaneFitResult.Failure)
		  {
			AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无平面能被这些点拟合。");
			circle = Circle.Unset;
			return false;
		  }

		  Sphere sphere = Sphere.FitSphereToPoints(points);
		  if (!sphere.IsValid)
		  {
			AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无球体能被这些点拟合。");
			circle = Circle.Unset;
			return false;
		  }

		  // Only a true circle result counts as success; any other intersection outcome adds a
		  // warning and returns false.
		  if (Intersection.PlaneSphere(plane, sphere, out circle) == PlaneSphereIntersection.Circle)
		  {
			return true;
		  }
		  AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "已拟合的球体和平面无相交。");
		  return false;
		}
	  }
	}
