using System;
using Grasshopper.Kernel;
using Rhino;
using Rhino.Geometry;

namespace CurveComponents
{
	public class Component_OffsetCurveLoose : GH_Component, IGH_InitCodeAware
	{
		/// <summary>
		/// Initializes a new instance of the Component_OffsetCurveLoose class.
		/// </summary>
		public Component_OffsetCurveLoose()
		  : base("偏移曲线松弛", "Offset (L)", "用指定的距离偏移曲线的控制点。", "曲线", "Util")
		{
		}

        void IGH_InitCodeAware.SetInitCode(string code)
        {
            base.AssignInitCodeToInputParameter(1, code);
        }

		/// <summary>
		/// Registers all the input parameters for this component.
		/// </summary>
		protected override void RegisterInputParams(GH_InputParamManager pManager)
		{
			pManager.AddCurveParameter("曲线", "C", "要偏移的曲线", GH_ParamAccess.item);
			pManager.AddNumberParameter("距离", "D", "偏移距离", GH_ParamAccess.item, 1.0);
			pManager.AddPlaneParameter("平面", "P", "(可选)偏移操作的平面", GH_ParamAccess.item); pManager[2].Optional = true;
		}

		/// <summary>
		/// Registers all the output parameters for this component.
		/// </summary>
		protected override void RegisterOutputParams(GH_OutputParamManager pManager)
		{
			pManager.AddCurveParameter("曲线", "C", "产生的偏移", GH_ParamAccess.item);
		}

		/// <summary>
		/// This is the method that actually does the work.
		/// </summary>
		/// <param name="access">The access object is used to retrieve from inputs and store in outputs.</param>
		protected override void SolveInstance(IGH_DataAccess access)
		{
			Curve curve = null;
			double distance = double.NaN;
			Plane plane = Plane.Unset;

			if (!access.GetData(0, ref curve)) { return; }
			if (!access.GetData(1, ref distance)) { return; }
			// The plane is optional, so a missing value is not treated as a failure; an unset
			// plane falls back to the curve's own plane.
			access.GetData(2, ref plane);
			if (!plane.IsValid)
			{
				// The bounding box diagonal is used as the planarity tolerance, so fairly
				// non-planar curves still yield a plane.
				if (!curve.TryGetPlane(out plane, curve.GetBoundingBox(false).Diagonal.Length))
				{
					this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "无法从曲线构造偏移平面");
					return;
				}
			}

			if (!plane.IsValid) { return; }
			if (!RhinoMath.IsValidDouble(distance)) { return; }
			// Only an exact zero short-circuits; tiny nonzero distances still run the control
			// point offset.
			if (distance.Equals(0.0))
			{
				access.SetData(0, curve);
				return;
			}

			NurbsCurve nurb = curve.ToNurbsCurve();
			// OffsetLoose moves the control points of the NURBS copy in place, so the output is
			// that modified copy.
			if (OffsetLoose(nurb, distance, plane))
			{
				access.SetData(0, nurb);
				return;
			}

			this.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "偏移因未知原因而失败");
			// On failure the unmodified input is still output alongside the error.
			access.SetData(0, curve);
		}

		private static bool OffsetLoose(NurbsCurve crv, double distance, Plane plane)
		{
			// Next, get a polyline that connects all the control points.
			Polyline cp = crv.Points.ControlPolygon();
			// Fewer than two points or a zero-length control polygon cannot supply tangent
			// directions.
			if (null == cp || cp.Count < 2 || cp.Length <= 0.0) { return false; }

			// Note, control point counts for periodic (closed) curves
			// usually have degree extra control points, so the first and last
			// control points are super close together. Since they're so close
			// together their offset vectors are inaccurate and result in
			// ugly 'cow lick' problems.
			bool closed = crv.IsPeriodic;

			for (int i = 0; i < crv.Points.Count; i++)
			{
				int index = i;
				if (closed)
				{
					// Ignore the 'extra' points that overlap at the seam.
					index = index % (crv.Points.Count - crv.Degree);
				}

				Point3d newpoint = OffsetPoint2(cp, index, distance, plane);

				ControlPoint cpi = crv.Points[i];
				cpi.Location = newpoint;
				crv.Points[i] = cpi;
			}

			return true;
		}

		private static Point3d OffsetPoint2(Polyline cp, int idx, double distance, Plane plane)
		{
			// For a closed polygon the tangent search wraps around the seam instead of mirroring
			// the neighbouring segment.
			bool wrap = cp.IsClosed;

			// Get normalized vectors going in and out.
			Vector3d a = Tangent0(cp, idx, wrap);
			Vector3d b = Tangent1(cp, idx, wrap);
			double alpha = Vector3d.VectorAngle(a, b);
			if (alpha >= Math.PI)
			{
				// Weird angle, don't bother doing any transformation.
				return cp[idx];
			}

			// Rough average, which actually works well for tiny-angle situations.
			Vector3d xform = a + b;

			// Flatten into plane parallel coordinates
			xform.Transform(Transform.PlanarProjection(plane));

			// Get the 'outward' vector angled to the side.
			xform.Rotate(-Math.PI / 2.0, plane.ZAxis);
			if (!xform.Unitize()) { return cp[idx]; }

			// Increase the desired magnitude by some constant, based
			// on how sharp the incoming angle is.
			double angle_scale = distance / Math.Cos(0.5 * alpha);

			xform *= angle_scale;
			return cp[idx] + xform;
		}

		/// <returns>The normalized vector of the tangent before the index.</returns>
		private static Vector3d Tangent0(Polyline cp, int idx, bool wrap)
		{
			// Running it backwards prevents problems with closed loops.
			for (int i = idx - 1; i > int.MinValue; i--)
			{
				// For 0, idx, [0,idx,idx+1] is a bad tangent.
				// For N, idx, [N,idx-1,idx] is a good tangent.
				int j = i;
				if (j < 0)
				{
					if (wrap)
					{
						// Adding Count-1 skips the duplicated closing vertex, which coincides with
						// vertex 0.
						j += cp.Count - 1;
					}
					else
					{
						// At an open end with no previous segment, the outgoing direction is
						// reused so the end point moves perpendicular to its only segment.
						return Tangent1(cp, idx, false);
					}
				}
				// Having walked all the way round back to idx means every other vertex coincides
				// with it, so no direction exists.
				if (j == idx) { return Vector3d.Unset; }

				Vector3d rc = cp[idx] - cp[j];
				// Zero-length segments fail to unitize, so the search continues to the next
				// distinct vertex.
				if (rc.Unitize()) { return rc; }
			}

			return Vector3d.Unset;
		}

		/// <returns>The normalized vector of the tangent after the index.</returns>
		private static Vector3d Tangent1(Polyline cp, int idx, bool wrap)
		{
			for (int i = idx + 1; i < int.MaxValue; i++)
			{
				// For 0, idx, [0,idx,idx+1] is a bad tangent.
				// For N, idx, [N,idx-1,idx] is a good tangent.
				int j = i;
				if (j >= cp.Count)
				{
					if (wrap)
					{
						j -= cp.Count - 1;
					}
					else
					{
						// At the open end the incoming direction is reused, mirroring Tangent0.
						return Tangent0(cp, idx, false);
					}
				}
				if (j == idx) { return Vector3d.Unset; }

				Vector3d rc = cp[j] - cp[idx];
				if (rc.Unitize()) { return rc; }
			}

			return Vector3d.Unset;
		}

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.secondary | GH_Exposure.obscure; }
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{80E55FC2-933B-4bfb-A353-12358786DBA8}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return Properties.Resources.CurveOffsetLoose_24x24; }
        }
	}
}
