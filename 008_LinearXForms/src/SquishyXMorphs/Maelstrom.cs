/*
 * Spirals geometry around a plane as if it were caught in a vortex. BeforeSolveInstance copies the
 * angle input's degrees setting into _useDegrees before SolveInstance runs. SolveInstance reads
 * the six inputs and converts the winding angle to radians when that flag is set. It then builds a
 * MaelstromSpaceMorph and passes it, with the geometry and the rigid flag, to SolveInstanceHelper.
 * A missing input ends the solve with no output.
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
	public class Maelstrom : MorphComponent
	{
		/// <summary>
		/// Only BeforeSolveInstance writes this field. It starts false and keeps its last value if
		/// input 4 is not a Param_Number.
		/// </summary>
		bool _useDegrees;
		public Maelstrom()
			: base("绕转", "绕转", "螺旋畸变对象，仿若它们被捕获在漩涡内一样")
		{ }

		protected override void RegisterInputParams(GH_InputParamManager PM)
		{
			PM.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
			PM.AddPlaneParameter("平面", "P", "螺旋基准平面", GH_ParamAccess.item, Plane.WorldXY);
			PM.AddNumberParameter("第一", "R0", "第一个半径", GH_ParamAccess.item, 0.1);
			PM.AddNumberParameter("第二", "R1", "第二个半径", GH_ParamAccess.item, 10.0);
			PM.AddAngleParameter("角度", "A", "缠绕角度(弧度)", GH_ParamAccess.item, RhinoMath.PI / 2.0);
			PM.AddBooleanParameter("硬性", "R", "几何体在变换后不会被畸变", GH_ParamAccess.item, false);
		}

		protected override void RegisterOutputParams(GH_OutputParamManager PM)
		{
			PM.AddGeometryParameter("几何体", "G", "已变形的几何体", GH_ParamAccess.item);
		}

		public override bool Read(GH_IReader reader)
		{
			// 5 is the index of the rigid input R, the last one registered.
			EnsureRigidInputData(reader, 5);
			return base.Read(reader);
		}

		protected override void BeforeSolveInstance()
		{
			//Grab whether or not the degrees flag is set on our number input
			var param = Params.Input[4] as Param_Number;
			if (null != param)
			{
				_useDegrees = param.UseDegrees;
			}
		}

		protected override void SolveInstance(IGH_DataAccess DA)
		{
			IGH_GeometricGoo goo = null;
			Plane spiralPlane = Plane.WorldXY;
			double r0 = 1.0;
			double r1 = 1.0;
			double windingAngle = 0.0;
			bool rigid = false;

			//Fail if there's a problem
			if (!DA.GetData(0, ref goo)) return;
			if (!DA.GetData(1, ref spiralPlane)) return;
			if (!DA.GetData(2, ref r0)) return;
			if (!DA.GetData(3, ref r1)) return;
			if (!DA.GetData(4, ref windingAngle)) return;
			if (!DA.GetData(5, ref rigid)) return;

			//If our signals say we need to use degrees instead of radians...convert!
			if (_useDegrees)
			{
				// For example, 90 entered in degrees becomes π/2, about 1.5708, which equals the
				// default.
				windingAngle = RhinoMath.ToRadians(windingAngle);
			}

			var morph = new MaelstromSpaceMorph(spiralPlane, r0, r1, windingAngle)
			{
				PreserveStructure = false,
				QuickPreview = false
			};

			goo = SolveInstanceHelper(morph, goo, rigid);

			DA.SetData(0, goo);
		}

		protected override System.Drawing.Bitmap Icon
		{
			get { return XformComponents.Properties.Resources.Mealstrom_24x24; }
		}

		public override Guid ComponentGuid
		{
			get { return new Guid("{134A849B-0FF4-4F36-BDD5-95E3996BAE8B}"); }
		}
	}
}
