/*
 * Finds a circle tangent to two curves, guided by a point near the wanted centre. SolveInstance
 * projects the guide point onto both curves and hands the closest-point parameters to
 * Circle.TryFitCircleTT as starting guesses. If no valid circle comes back, it retries from guide
 * points pushed out in random directions by a growing distance, and outputs the first valid circle
 * or a warning.
 */
using System;

using Grasshopper.Kernel;
using Rhino.Geometry;

namespace CurveComponents
{
  public class Component_CircleTanTan : GH_Component
  {
	public Component_CircleTanTan() : base("圆两切", "CircleTT", "创建一个相切于两条曲线的圆。", "曲线", "Primitive") { }

	#region Registration

	protected override void RegisterInputParams(GH_InputParamManager pManager)
	{
	  pManager.AddCurveParameter("曲线A", "A", "用于相切约束的第一条曲线", GH_ParamAccess.item);
	  pManager.AddCurveParameter("曲线B", "B", "用于相切约束的第二条曲线", GH_ParamAccess.item);
	  pManager.AddPointParameter("点", "P", "圆中心点导引", GH_ParamAccess.item);
	}
	protected override void RegisterOutputParams(GH_OutputParamManager pManager)
	{
	  pManager.AddCircleParameter("圆", "C", "产生的圆", GH_ParamAccess.item);
	}

	public override GH_Exposure Exposure { get { return GH_Exposure.secondary | GH_Exposure.obscure; } }
	public override Guid ComponentGuid { get { return new Guid("{50B204EF-D3DE-41bb-A006-02FBA2D3F709}"); } }

	protected override System.Drawing.Bitmap Icon
	{
	  get { return Properties.Resources.CircleTanTan2Curves_24x24; }
	}

	#endregion

	protected override void SolveInstance(IGH_DataAccess DA)
	{
	  Curve A = null;
	  Curve B = null;
	  Point3d C = Point3d.Unset;
	  if (!DA.GetData(0, ref A)) { return; }
	  if (!DA.GetData(1, ref B)) { return; }
	  if (!DA.GetData(2, ref C)) { return; }

	  if (!C.IsValid) { return; }

	  double length1 = A.GetLength();
	  double length2 = B.GetLength();

	  // The search radius is a quarter of the mean curve length, e.g. lengths 10 and 30 give 5,
	  // searched in steps of 0.05, so at most 100 attempts.
	  double maxDistance = 0.25 * ((length1 + length2) / 2);

	  // The fixed seed makes the sequence of offsets, and so the chosen circle, repeat on every
	  // solve.
	  var pRand = new Random(1);

	  Interval u = new Interval(0, 2 * Math.PI);
	  Interval v = new Interval(-0.5 * Math.PI, 0.5 * Math.PI);

	  double distance;
	  for (distance = 0; distance < maxDistance; distance += 0.01 * maxDistance)
	  {
		double uV = u.ParameterAt(pRand.NextDouble());
		double vV = v.ParameterAt(pRand.NextDouble());
		Vector3d sOffset = new Vector3d(Math.Cos(uV) * Math.Sin(Math.Abs(vV)),
								   Math.Sin(uV) * Math.Sin(Math.Abs(vV)),
								   Math.Sin(vV));
		// The first pass has distance 0, so it tries the guide point itself before any offset.
		sOffset *= distance;

		Point3d pointOffset = C + sOffset;

		double pA; double pB;
		// A failed projection ends the whole solve, not just this attempt.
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

		Circle circle = Circle.TryFitCircleTT(A, B, pA, pB);

		if (circle.IsValid)
		{
		  DA.SetData(0, circle);
		  return;
		}
		else if (distance == 0)
		{
		  // Only raised after the first, unshifted attempt fails; later attempts add no message.
		  AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "圆无法在一次尝试中拟合。");
		}
	  }

	  // Also reached without any attempt when maxDistance is 0 or less, since the loop condition
	  // fails at once, e.g. for two zero-length curves.
	  AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无圆可以拟合");
	}
  }
}
