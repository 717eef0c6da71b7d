/*
 * Computes the inscribed circle of triangle A, B, C. The centre is where the angle bisectors at A
 * and B cross, the circle's plane takes its normal from the cross product of two edges, and the
 * radius is the centre's distance to the line through A and B. Degenerate triangles and failed
 * intersections add a warning and set no outputs.
 */
using System;

using Grasshopper.Kernel;
using Rhino.Geometry;
using Rhino.Geometry.Intersect;

namespace CurveComponents
{
	public class Component_InCircle : GH_Component
	{
		public Component_InCircle() : base("内切圆", "内切圆", "创建一个三角形的内切圆。", "曲线", "Primitive") { }

		#region Registration

		protected override void RegisterInputParams(GH_InputParamManager pManager)
		{
			pManager.AddPointParameter("角A", "A", "三角形的第一个角", GH_ParamAccess.item);
			pManager.AddPointParameter("角B", "B", "三角形的第二个角", GH_ParamAccess.item);
			pManager.AddPointParameter("角C", "C", "三角形的第三个角", GH_ParamAccess.item);
		}
		protected override void RegisterOutputParams(GH_OutputParamManager pManager)
		{
			pManager.AddCircleParameter("圆", "C", "产生的圆", GH_ParamAccess.item);
			pManager.AddPlaneParameter("平面", "P", "圆平面", GH_ParamAccess.item);
			pManager.AddNumberParameter("半径", "R", "圆半径", GH_ParamAccess.item);
			pManager.HideParameter(1);
		}

		public override GH_Exposure Exposure { get { return GH_Exposure.secondary | GH_Exposure.obscure; } }
		public override Guid ComponentGuid { get { return new Guid("{28B1C4D4-AB1C-4309-ACCD-1B7A954ED948}"); } }

		protected override System.Drawing.Bitmap Icon
		{
			get { return Properties.Resources.InCircle_24x24; }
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

			Vector3d VA = B - A;
			Vector3d VB = C - B;
			Vector3d VC = A - C;

			// Edges shorter than 1e-10 mean two corners coincide.
			if (VA.IsTiny(1e-10) || VB.IsTiny(1e-10) || VC.IsTiny(1e-10))
			{
				AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "三角形是是退化的，不存在解");
				return;
			}
			// A nonzero result means the first two edges are parallel or antiparallel, so the
			// corners are collinear.
			if (VA.IsParallelTo(VB) != 0)
			{
				AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "三角形是是退化的，不存在解");
				return;
			}

			VA.Unitize();
			VB.Unitize();
			VC.Unitize();

			// After unitizing, VA points from A to B and −VC from A to C, so their sum bisects the
			// angle at A; VB − VA does the same at B. E.g. A(0,0), B(4,0), C(0,3) give direction
			// (1,1) at A and a centre of (1,1).
			Line La = new Line(A, A + (-VC + VA));
			Line Lb = new Line(B, B + (VB - VA));

			double rA; double rB;
			bool success = Intersection.LineLine(La, Lb, out rA, out rB);
			if (!success)
			{
				AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "内切圆中心无法被解算");
				return;
			}

			Plane P = new Plane(La.PointAt(rA), Vector3d.CrossProduct(VA, VB));
			Line L = new Line(A, B);

			// The false flag measures to the infinite line, which is the perpendicular distance;
			// for the example triangle this is 1.
			var R = L.DistanceTo(P.Origin, false);

			var rc = new Circle(P, R);
			DA.SetData(0, rc);
			DA.SetData(1, P);
			DA.SetData(2, R);
		}
	}
}
