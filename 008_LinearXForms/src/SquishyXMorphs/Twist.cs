/*
 * Twists geometry about a line axis. BeforeSolveInstance records whether the angle input is set to
 * degrees. SolveInstance then reads the five inputs, converts the angle to radians if needed, and
 * fills a TwistSpaceMorph. It passes the morph, with the geometry and the rigid flag, to
 * SolveInstanceHelper. Any missing input ends the solve with no output.
 */
using System;
using GH_IO.Serialization;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;
using Rhino;
using Rhino.Geometry;
using Rhino.Geometry.Morphs;

namespace SquishyXMorphs
{
	public class Twist : MorphComponent
	{
		/// <summary>
		/// Only BeforeSolveInstance writes this field, from input 2. It stays false, or at its last
		/// value, if that input is not a Param_Number.
		/// </summary>
		bool _useDegrees;
		public Twist()
			: base("扭转", "扭转", "通过绕轴扭转来畸变对象")
		{ }

		protected override void RegisterInputParams(GH_InputParamManager PM)
		{
			PM.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
			PM.AddLineParameter("轴", "X", "扭转轴", GH_ParamAccess.item);
			PM.AddAngleParameter("角度", "A", "扭转角度(弧度)", GH_ParamAccess.item, RhinoMath.PI / 2.0);
			PM.AddBooleanParameter("无限", "I", "若true，则畸变作用在整个对象上，即使轴比对象短。",
				GH_ParamAccess.item, false);
			PM.AddBooleanParameter("硬性", "R", "几何体在变换后不会被畸变", GH_ParamAccess.item, false);
		}

		protected override void RegisterOutputParams(GH_OutputParamManager PM)
		{
			PM.AddGeometryParameter("几何体", "G", "已变形的几何体", GH_ParamAccess.item);
		}

		public override bool Read(GH_IReader reader)
		{
			// 4 is the index of the rigid input R, registered last above. It must track any change
			// to the inputs.
			EnsureRigidInputData(reader, 4);
			return base.Read(reader);
		}

		protected override void BeforeSolveInstance()
		{
			//Grab whether or not the degrees flag is set on our number input
			var param = Params.Input[2] as Param_Number;
			if (null != param)
			{
				_useDegrees = param.UseDegrees;
			}
		}

		protected override void SolveInstance(IGH_DataAccess DA)
		{
			IGH_GeometricGoo goo = null;
			// Line.Unset is only a starting value. The axis must come from input 1, or the solve
			// returns early.
			Line twistAxis = Line.Unset;
			double twistAngle = 0.0;
			bool infinite = false;
			bool rigid = false;

			//Fail if there's a problem
			if (!DA.GetData(0, ref goo)) return;
			if (!DA.GetData(1, ref twistAxis)) return;
			if (!DA.GetData(2, ref twistAngle)) return;
			if (!DA.GetData(3, ref infinite)) return;
			if (!DA.GetData(4, ref rigid)) return;

			if (_useDegrees)
			{
				// TwistAngleRadians expects radians, so 180 entered in degrees becomes π here.
				twistAngle = RhinoMath.ToRadians(twistAngle);
			}

			var morph = new TwistSpaceMorph
			{
				TwistAxis = twistAxis,
				TwistAngleRadians = twistAngle,
				InfiniteTwist = infinite,
				PreserveStructure = false,
				QuickPreview = false
			};

			goo = SolveInstanceHelper(morph, goo, rigid);

			DA.SetData(0, goo);
		}

		protected override System.Drawing.Bitmap Icon
		{
			get { return XformComponents.Properties.Resources.TwistMorph_24x24; }
		}

		public override GH_Exposure Exposure
		{
			get { return GH_Exposure.secondary; }
		}

		public override Guid ComponentGuid
		{
			get { return new Guid("{9509CB30-D24F-4F55-A5AC-BF0B12A06CFA}"); }
		}
	}
}
