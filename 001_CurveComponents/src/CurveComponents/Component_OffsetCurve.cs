/*
 * A Grasshopper component that offsets a curve by a distance within a plane, using a selectable
 * corner style. The solve step validates the distance and the plane. It derives a fitting
 * tolerance and clamps the corner index into the range of the style table. It then calls
 * Curve.Offset and joins the resulting pieces. For polyline input, the joined result is simplified
 * back into line segments.
 */
using System;
using Grasshopper.Kernel;
using Rhino;
using Rhino.Geometry;

namespace CurveComponents
{
	public class Component_OffsetCurve : GH_Component, IGH_InitCodeAware
	{
		/// <summary>
		/// Initializes a new instance of the Component_OffsetCurve class.
		/// </summary>
		public Component_OffsetCurve()
			: base("偏移曲线", "偏移", "用指定距离偏移曲线", "曲线", "Util")
		{
		}

        /// <summary>
        /// Init code typed when the component is created is sent to input index 1, the distance.
        /// </summary>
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
			pManager.AddPlaneParameter("平面", "P", "偏移操作的平面", GH_ParamAccess.item, Plane.WorldXY);
            // The corner input defaults to Smooth. Its integer value maps onto the
            // CurveOffsetCornerStyle members listed in the description.
            pManager.AddIntegerParameter("角", "C", "角类型标志。可能的值:" + Environment.NewLine + Environment.NewLine + "无 = 0" + Environment.NewLine + "锐角 = 1" + Environment.NewLine + "圆角 = 2" + Environment.NewLine + "平滑 = 3" + Environment.NewLine + "斜角 = 4", GH_ParamAccess.item, (int)CurveOffsetCornerStyle.Smooth);

            // Index 3 is the corner input registered just above. Named values let the user pick a
            // style by name instead of typing the integer.
            Grasshopper.Kernel.Parameters.Param_Integer cornerType = pManager[3] as Grasshopper.Kernel.Parameters.Param_Integer;
            if (cornerType != null)
            {
                cornerType.AddNamedValue("无", (int)CurveOffsetCornerStyle.None);
                cornerType.AddNamedValue("锐角", (int)CurveOffsetCornerStyle.Sharp);
                cornerType.AddNamedValue("圆角", (int)CurveOffsetCornerStyle.Round);
                cornerType.AddNamedValue("平滑", (int)CurveOffsetCornerStyle.Smooth);
                cornerType.AddNamedValue("斜角", (int)CurveOffsetCornerStyle.Chamfer);
            }
		}

		/// <summary>
		/// Registers all the output parameters for this component.
		/// </summary>
		protected override void RegisterOutputParams(GH_OutputParamManager pManager)
		{
			pManager.AddCurveParameter("曲线", "C", "产生的偏移", GH_ParamAccess.list);
		}

		/// <summary>
		/// This is the method that actually does the work.
		/// </summary>
		/// <param name="DA">The DA object is used to retrieve from inputs and store in outputs.</param>
		protected override void SolveInstance(IGH_DataAccess DA)
		{
			Curve curve = null;
			// These values are only placeholders. GetData overwrites them, and every input has a
			// default.
			double distance = double.NaN;
			Plane plane = Plane.Unset;
		  	int sub_type = (int)CurveOffsetCornerStyle.None;

			if (!DA.GetData(0, ref curve)) { return; }
			if (!DA.GetData(1, ref distance)) { return; }
			if (!DA.GetData(2, ref plane)) { return; }
			if (!DA.GetData(3, ref sub_type)) { return; }

			// This rejects NaN and RhinoMath's unset value before they can reach the tolerance or
			// the offset call.
			if (!RhinoMath.IsValidDouble(distance))
			{
				AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "偏移距离不是有效数值");
				return;
			}

			if (!plane.IsValid)
			{
				AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "偏移平面不是有效平面");
				return;
			}

			double d = Math.Abs(distance);

			// Tolerance is document tolerance or a fraction of the offset distance, whichever is smaller.
			double z = Math.Min(GH_Component.DocumentTolerance(), 0.1 * d);
            double a = 0.1 * GH_Component.DocumentAngleTolerance();
		  	// The corner index is clamped into 0..4 without any message. For example, 7 becomes 4
		  	// (Chamfer) and -2 becomes 0 (None).
		  	sub_type = Math.Min(sub_type, 4);
            sub_type = Math.Max(sub_type, 0);

			// ZERO DISTANCE
			if (Math.Abs(distance) < 1e-64)
			{
				DA.SetDataList(0, new Curve[] { curve });
				return;
			}

			// OFFSET
            CurveOffsetCornerStyle corner = CurveOffsetCornerStyle.None;
            // These mappings must stay aligned with the named values registered on the corner
            // input.
            if (sub_type == 0) corner = CurveOffsetCornerStyle.None;
            if (sub_type == 1) corner = CurveOffsetCornerStyle.Sharp;
            if (sub_type == 2) corner = CurveOffsetCornerStyle.Round;
            if (sub_type == 3) corner = CurveOffsetCornerStyle.Smooth;
            if (sub_type == 4) corner = CurveOffsetCornerStyle.Chamfer;
			Curve[] crv = null;
			// The offset may come back as several pieces, which is why the output is a list. A
			// null result is reported as a failure.
			crv = curve.Offset(plane, distance, z, corner);
			if (crv == null)
			{
				AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "曲线偏移失败。");
				return;
			}

			// If joining fails, the unjoined pieces are still output, with a warning.
			Curve[] joined = Curve.JoinCurves(crv);
			if (null == joined)
			{
				AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "偏移成功，但组合失败。输出可能是分段。");
				DA.SetDataList(0, crv);
				return;
			}

			// For polyline input, each joined curve is simplified at tolerance z and a 0.1 degree
			// angle. This rebuilds and merges its line spans. If simplification returns null, the
			// joined curve is kept.
			if (curve.IsPolyline())
			{
				for (int i = 0; i < joined.Length; i++)
				{
					Curve simple = joined[i].Simplify(CurveSimplifyOptions.RebuildLines | CurveSimplifyOptions.Merge, z, RhinoMath.ToRadians(0.1));
					if (null != simple) { joined[i] = simple; }
				}
			}

			DA.SetDataList(0, joined);
		}

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.secondary; }
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{1A38D325-98DE-455c-93F1-BCA431BC1243}"); }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return Properties.Resources.CurveOffset_24x24; }
        }
	}
}
