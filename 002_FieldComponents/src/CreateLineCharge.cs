/*
 * Builds a single-element field from a GH_LineCharge made of a line segment and a charge. The
 * charge is bounded by the box when a valid box is supplied.
 */
using System;
using System.Drawing;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino;
using Rhino.Geometry;

namespace FieldComponents
{
	public class CreateLineCharge : GH_Component
	{
		public CreateLineCharge() : base("线电荷", "LCharge", "创建一个由线电荷引起的力场", "向量", "力场")
		{
		}
		protected override Bitmap Icon
		{
			get
			{
				return Properties.Resources.LineCharge_24x24;
			}
		}
		public override GH_Exposure Exposure
		{
			get
			{
				return GH_Exposure.primary;
			}
		}
		public override Guid ComponentGuid
		{
			get
			{
				return new Guid("{8CC9EB88-26A7-4baa-A896-13E5FC12416A}");
			}
		}
		protected override void RegisterInputParams(GH_InputParamManager pManager)
		{
			pManager.AddLineParameter("直线", "L", "作为直线段电荷的几何体", GH_ParamAccess.item);
			pManager.AddNumberParameter("电荷", "C", "点对象的电荷量", GH_ParamAccess.item, 1.0);
			pManager.AddBoxParameter("边界", "B", "(可选)此力场的边界", GH_ParamAccess.item);
			pManager[2].Optional = true;
		}
		protected override void RegisterOutputParams(GH_OutputParamManager pManager)
		{
			pManager.AddFieldParameter("力场", "F", "由线电荷引起的力场", GH_ParamAccess.item);
		}
		protected override void SolveInstance(IGH_DataAccess DA)
		{
			Line segment = Line.Unset;
			double charge = double.NaN;
			Box box = Box.Unset;
			if (!DA.GetData(0, ref segment))
			{
				return;
			}
			if (!DA.GetData(1, ref charge))
			{
				return;
			}
			// The box is optional, so the GetData result is ignored. With no input the box stays
			// Box.Unset, fails IsValid below, and the charge is left unbounded.
			DA.GetData(2, ref box);
			// RhinoMath.IsValidDouble rejects NaN, infinity and RhinoMath.UnsetValue. Such a
			// charge returns without a message, and the output stays empty.
			if (!RhinoMath.IsValidDouble(charge))
			{
				return;
			}
			GH_LineCharge lineCharge = new GH_LineCharge();
			lineCharge.Segment = segment;
			lineCharge.Charge = charge;
			if (box.IsValid)
			{
				lineCharge.IsLimited = true;
				lineCharge.Limits = box;
			}
			GH_Field field = new GH_Field();
			field.Elements.Add(lineCharge);
			DA.SetData(0, field);
		}
	}
}
