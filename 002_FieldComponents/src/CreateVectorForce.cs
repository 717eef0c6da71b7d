/*
 * Builds a single-element field from a GH_VectorForce whose Chord is the input line. The force is
 * limited to the optional box when that box is valid.
 */
using System;
using System.Drawing;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;

namespace FieldComponents
{
	public class CreateVectorForce : GH_Component
	{
		public CreateVectorForce() : base("向量力", "FVector", "创建一个由向量力引起的力场", "向量", "力场")
		{
		}
		protected override Bitmap Icon
		{
			get
			{
				return Properties.Resources.VectorForce_24x24;
			}
		}
		public override GH_Exposure Exposure
		{
			get
			{
				return GH_Exposure.primary | GH_Exposure.obscure;
			}
		}
		public override Guid ComponentGuid
		{
			get
			{
				return new Guid("{D27CC1EA-9EF7-47bf-8EE2-C6662DA0E3D9}");
			}
		}
		protected override void RegisterInputParams(GH_InputParamManager pManager)
		{
			pManager.AddLineParameter("直线", "L", "作为直线段电荷的几何体", GH_ParamAccess.item);
			pManager.AddBoxParameter("边界", "B", "(可选)此力场的边界", GH_ParamAccess.item);
			pManager[1].Optional = true;
		}
		protected override void RegisterOutputParams(GH_OutputParamManager pManager)
		{
			pManager.AddFieldParameter("力场", "F", "由向量力引起的力场", GH_ParamAccess.item);
		}
		protected override void SolveInstance(IGH_DataAccess DA)
		{
			Line chord = Line.Unset;
			Box box = Box.Unset;
			if (!DA.GetData(0, ref chord))
			{
				return;
			}
			// The box is optional, and a missing one stays Box.Unset. Unlike the charge
			// components, the line itself is not checked with IsValid before use.
			DA.GetData(1, ref box);
			GH_VectorForce vectorForce = new GH_VectorForce();
			vectorForce.Chord = chord;
			if (box.IsValid)
			{
				vectorForce.IsLimited = true;
				vectorForce.Limits = box;
			}
			GH_Field field = new GH_Field();
			field.Elements.Add(vectorForce);
			DA.SetData(0, field);
		}
	}
}
