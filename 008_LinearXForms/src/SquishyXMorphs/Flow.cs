/*
 * Bends geometry from one curve onto another. SolveInstance reads the seven inputs in the order
 * they were registered and builds a FlowSpaceMorph from the two curves and their flip flags. It
 * then passes the morph, the geometry and the rigid flag to the inherited SolveInstanceHelper,
 * whose result becomes the single output. If any input fails to arrive, the solve ends with no
 * output set.
 */
using System;
using GH_IO.Serialization;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;
using Rhino.Geometry.Morphs;

namespace SquishyXMorphs
{
	public class Flow : MorphComponent
	{
		public Flow()
			: base("流动", "流动", "将对象从基准曲线重对准到目标曲线。")
		{ }

		protected override void RegisterInputParams(GH_InputParamManager PM)
		{
			PM.AddGeometryParameter("几何体", "G", "基础几何体", GH_ParamAccess.item);
			PM.AddCurveParameter("基准", "C0", "基准曲线", GH_ParamAccess.item);
			PM.AddCurveParameter("目标", "C1", "目标曲线", GH_ParamAccess.item);
			PM.AddBooleanParameter("反转基准", "R0", "若true,则基准曲线的方向被反转。", GH_ParamAccess.item, false);
			PM.AddBooleanParameter("反转目标", "R1", "若true,则目标曲线的方向被反转。", GH_ParamAccess.item, false);
			PM.AddBooleanParameter("延展", "S", "若true，则沿曲线方向的对象长度会被更改以反映曲线尺寸。",
				GH_ParamAccess.item, true);
			PM.AddBooleanParameter("硬性", "R", "几何体在变换后不会被畸变", GH_ParamAccess.item, false);
		}

		protected override void RegisterOutputParams(GH_OutputParamManager PM)
		{
			PM.AddGeometryParameter("几何体", "G", "已变形的几何体", GH_ParamAccess.item);
		}

		public override bool Read(GH_IReader reader)
		{
			// Index 6 is the position of the rigid input R, which is registered last above. It
			// must change if inputs are added or reordered. This call runs before base.Read.
			EnsureRigidInputData(reader, 6);
			return base.Read(reader);
		}

		protected override void SolveInstance(IGH_DataAccess DA)
		{
			IGH_GeometricGoo goo = null;
			Curve baseCurve = null;
			Curve targetCurve = null;
			bool flipBaseCurve = false;
			bool flipTargetCurve = false;
			bool scale = true;
			bool rigid = false;

			//Fail if there's a problem
			if (!DA.GetData(0, ref goo)) return;
			if (!DA.GetData(1, ref baseCurve)) return;
			if (!DA.GetData(2, ref targetCurve)) return;
			if (!DA.GetData(3, ref flipBaseCurve)) return;
			if (!DA.GetData(4, ref flipTargetCurve)) return;
			if (!DA.GetData(5, ref scale)) return;
			if (!DA.GetData(6, ref rigid)) return;

			// The last FlowSpaceMorph constructor argument is a prevent-stretching flag, so S is
			// negated. The default S = true passes false, which lets the object's length follow
			// the target curve.
			var morph = new FlowSpaceMorph(baseCurve, targetCurve, flipBaseCurve, flipTargetCurve, !scale)
			{
				PreserveStructure = false,
				QuickPreview = false
			};

			goo = SolveInstanceHelper(morph, goo, rigid);

			DA.SetData(0, goo);
		}

		protected override System.Drawing.Bitmap Icon
		{
			get { return XformComponents.Properties.Resources.FlowMorph_24x24; }
		}

		public override GH_Exposure Exposure
		{
			get { return GH_Exposure.secondary; }
		}

		public override Guid ComponentGuid
		{
			get { return new Guid("{C3249DA4-3F8E-4400-833E-E4E984D28657}"); }
		}
	}
}
