/*
 * Finds a circle tangent to three curves, using a point as a guide for the centre. SolveInstance
 * projects the guide point onto each curve and uses the three closest-point parameters as starting
 * guesses for Circle.TryFitCircleTTT. Failed fits are retried from guide points shifted in random
 * directions by steadily larger amounts, and the first valid circle is output; if none is found, a
 * warning is added.
 */
using System;

using Grasshopper.Kernel;
using Rhino.Geometry;

namespace CurveComponents
{
  public class Component_CircleTanTanTan : GH_Component
  {
	public Component_CircleTanTanTan() : base("圆三切", "CircleTTT", "创建一个与三条曲线相切的圆。", "曲线", "Primitive") { }

	#region Registration

	protected override void RegisterInputParams(GH_InputParamManager pManager)
	{
	  pManager.AddCurveParameter("曲线A", "A", "用于相切约束的第一条曲线", GH_ParamAccess.item);
	  pManager.AddCurveParameter("曲线B", "B", "用于相切约束的第二条曲线", GH_ParamAccess.item);
	  pManager.AddCurveParameter("曲线C", "C", "用于相切约束的第三条曲线", GH_ParamAccess.item);
	  pManager.AddPointParameter("点", "P", "圆中心点导引", GH_ParamAccess.item);
	}
	protected override void RegisterOutputParams(GH_OutputParamManager pManager)
	{
	  pManager.AddCircleParameter("圆", "C", "产生的圆", GH_ParamAccess.item);
	}

	public override GH_Exposure Exposure { get { return GH_Exposure.secondary | GH_Exposure.obscure; } }
	public override Guid ComponentGuid { get { return new Guid("{DCAA922D-5491-4826-9A22-5ADEFA139F43}"); } }

	protected override System.Drawing.Bitmap Icon
	{
	  get { return Properties.Resources.CircleTanTanTan_24x24; }
	}

	#endregion

	protected override void SolveInstance(IGH_DataAccess DA)
	{
	  Curve A = null;
	  Curve B = null;
	  Curve C = null;
	  Point3d D = Point3d.Unset;
	  if (!DA.GetData(0, ref A)) { return; }
	  if (!DA.GetData(1, ref B)) { return; }
	  if (!DA.GetData(2, ref C)) { return; }
	  if (!DA.GetData(3, ref D)) { return; }

	  if (!D.IsValid) { return; }

	  double length1 = A.GetLength();
	  double length2 = B.GetLength();
	  double length3 = C.GetLength();

	  // The shift limit is a quarter of the mean of the three lengths, e.g. 3, 6 and 9 give a mean
	  // of 6 and a limit of 1.5; with steps of 1% of that, at most 100 attempts are made.
	  double maxDistance = 0.25 * ((length1 + length2 + length3) / 3);

	  // Seed 1 keeps the random shifts the same from one solve to the next, so identical inputs
	  // pick the same circle.
	  Random pRand = new Random(1);

	  Interval u = new Interval(0, 2.0 * Math.PI);
	  Interval v = new Interval(-0.5 * Math.PI, 0.5 * Math.PI);

	  double distance;
	  for (distance = 0; distance < maxDistance; distance += 0.01 * maxDistance)
	  {
		double uV = u.ParameterAt(pRand.NextDouble());
		double vV = v.ParameterAt(pRand.NextDouble());
		Vector3d sOffset = new Vector3d(Math.Cos(uV) * Math.Sin(Math.Abs(vV)),
								   Math.Sin(uV) * Math.Sin(Math.Abs(vV)),
								   Math.Sin(vV));
		// At distance 0 this offset is zero, so the first attempt starts exactly at the guide
		// point.
		sOffset *= distance;

		Point3d pointOffset = D + sOffset;

		double pA; double pB; double pC;

		// Any curve that cannot take the projection stops the search at once with a warning.
		if (!A.ClosestPoint(pointOffset, out pA))
		{
		  AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无法投影到曲线A");
		  return;
		}

		if (!B.ClosestPoint(pointOffset, out pB))
		{
		  AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无法投影到曲线B");
		  return;
		}

		if (!C.ClosestPoint(pointOffset, out pC))
		{
		  AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无法投影到曲线C");
		  return;
		}

		// The three parameters are only starting guesses; the solver decides where the tangent
		// points end up.
		Circle circle = Circle.TryFitCircleTTT(A, B, C, pA, pB, pC);

		if (circle.IsValid)
		{
		  DA.SetData(0, circle);
		  return;
		}
		else if (distance == 0.0)
		{
		  // Shown once, when the attempt at the unshifted guide point fails.
		  AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "圆无法在一次尝试中拟合。");
		}
	  }

	  // Reached when every attempt fails, or with no attempt at all if maxDistance is not above 0.
	  AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无圆可以拟合");
	}
  }
}
