/*
 * A Grasshopper component that produces a curve partway between curve A and curve B. It builds a
 * ruled surface spanning the two curves and extracts the isocurve at constant v, at the tween
 * factor's position across the v domain. Factors at or near 0 and 1 return the input curves
 * directly. The m_blendType field picks the surface builder and is saved with the component.
 */
using Grasshopper.Kernel;
using Rhino;
using Rhino.Geometry;
using System;
using System.Drawing;
using CurveComponents.Properties;
using GH_IO.Serialization;


namespace CurveComponents
{
	///<summary>
	///补间
	///</summary>
	public class Component_TweenCurves : GH_Component
	{
		/// <summary>
		/// The value 0 selects StraightBlend and 1 selects PerpendicularBlend. Any other value
		/// leaves the surface null, and the solve fails at step 1. In the shown code, only Read
		/// assigns this field.
		/// </summary>
		private int m_blendType;

		/// <summary>
		/// Initializes a new instance of the Component_TweenCurves class.
		/// </summary>
		public Component_TweenCurves()
		  : base("补间曲线", "TweenCrv", "于两曲线间补间。", "曲线", "Spline")
		{
			UpdateMessage();
		}

		///<inheritdoc />
		public override GH_Exposure Exposure
		{
			get { return GH_Exposure.secondary | GH_Exposure.obscure; }
		}

		///<inheritdoc />
		public override Guid ComponentGuid
		{
			get { return new Guid("{139619D2-8B18-47B6-B3B9-BF4FEC0D6EB1}"); }
		}

		///<inheritdoc />
		protected override Bitmap Icon
		{
			get { return Resources.TweenCurves_24x24; }
		}

		/// <summary>
		/// Registers all the input parameters for this component.
		/// </summary>
		protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
		{
			pManager.AddCurveParameter("曲线A", "A", "要补间自的曲线", GH_ParamAccess.item);
			pManager.AddCurveParameter("曲线B", "B", "要补间至的曲线", GH_ParamAccess.item);
			pManager.AddNumberParameter("系数", "F", "补间系数(0.0=曲线A,1.0=曲线B", GH_ParamAccess.item, 0.5);
		}

		/// <summary>
		/// Registers all the output parameters for this component.
		/// </summary>
		protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
		{
			pManager.AddCurveParameter("补间", "T", "产生的补间曲线", GH_ParamAccess.item);
		}

		/// <summary>
		/// This is the method that actually does the work.
		/// </summary>
		/// <param name="DA">The DA object is used to retrieve from inputs and store in outputs.</param>
		protected override void SolveInstance(IGH_DataAccess DA)
		{
			Curve crvA = null, crvB = null;
			double value = 0.5;
			if (!DA.GetData(0, ref crvA)) { return; }
			if (!DA.GetData(1, ref crvB)) { return; }
			if (!DA.GetData(2, ref value)) { return; }

			if (!RhinoMath.IsValidDouble(value)) { return; }

			// The small slack accepts rounding noise. For example, -0.0000005 passes this check
			// and then returns curve A below, and 1.0000005 returns curve B.
			if (value < -1e-6)
			{
				AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "补间系数必须大于等于0");
				return;
			}
			if (value > 1.000001)
			{
				AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "补间系数必须小于等于1");
				return;
			}

			// The exact ends skip surface construction and pass the input curves through
			// unchanged.
			if (value <= 0)
			{
				DA.SetData(0, crvA);
				return;
			}

			if (value >= 1)
			{
				DA.SetData(0, crvB);
				return;
			}

			Surface srf = null;
			switch (m_blendType)
			{
				case 0: srf = StraightBlend(crvA, crvB); break;
				case 1: srf = PerpendicularBlend(crvA, crvB); break;
			}
			if (null == srf)
			{
				AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "无法计算补间[步骤:1]");
				return;
			}

			// ParameterAt maps the 0..1 factor onto the v domain. For example, a domain of [0, 2]
			// with a factor of 0.25 gives v = 0.5.
			double v = srf.Domain(1).ParameterAt(value);
			// Direction 0 extracts the curve running along u at the constant v, so it follows the
			// curves rather than the rulings between them.
			Curve crv = srf.IsoCurve(0, v);
			if (null == crv)
			{
				AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "无法计算补间[步骤:2]");
				return;
			}

			DA.SetData(0, crv);
			// The isocurve is a separate object, so the surface can be disposed after the output
			// is set.
			srf.Dispose();
		}

		private Surface StraightBlend(Curve A, Curve B)
		{
			// The ruled surface's u direction follows the input curves, and its v direction spans
			// from A to B.
			return NurbsSurface.CreateRuledSurface(A, B);
		}
		private Surface PerpendicularBlend(Curve A, Curve B)
		{
			return NurbsSurface.CreateRuledSurface(A, B);
		}

		private Curve SpanCurve(Curve A, Curve B, double ta, double tb)
		{
			Point3d a = A.PointAt(ta);
			Point3d b = B.PointAt(tb);
			double dist = a.DistanceTo(b);
			if (dist < 1e-12) { return null; }

			Vector3d tanA = A.TangentAt(ta);
			Vector3d tanB = B.TangentAt(tb);
			Vector3d v = b - a;
			Vector3d v2 = -v;
			Vector3d axisA = Vector3d.CrossProduct(tanA, v);
			Vector3d axisB = Vector3d.CrossProduct(tanA, v2);
			tanA.Rotate(+RhinoMath.HalfPI, axisA);
			tanB.Rotate(-RhinoMath.HalfPI, axisB);
			tanA *= 0.5 * dist;
			tanB *= 0.5 * dist;

			Point3d[] pts = new Point3d[] { a, a + tanA, b + tanB, b };
			return NurbsCurve.Create(false, 3, pts);
		}

	  /// <summary>
	  /// This is called from the constructor and after Read, so the label under the component is
	  /// refreshed whenever state is loaded.
	  /// </summary>
	  private void UpdateMessage()
	  {
		this.Message = "" ;
	  }

      public override bool Write(GH_IWriter writer)
        {
            // The blend type is stored under the key "BlendType" before the base data is written.
            // Read retrieves it under the same key.
            writer.SetInt32("BlendType", m_blendType);
            return base.Write(writer);
        }
        public override bool Read(GH_IReader reader)
        {
            // The reset comes before TryGetInt32 because that call leaves the value untouched when
            // the key is absent. Files without the key therefore fall back to the straight blend.
            m_blendType = 0;
            reader.TryGetInt32("BlendType", ref m_blendType);
            UpdateMessage();
            return base.Read(reader);
        }
	}
}
