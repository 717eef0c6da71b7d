/*
 * Builds a single-element field from a GH_PointCharge made of a location, a charge and a decay.
 * The charge is limited to the optional box when that box is valid.
 */
using System;
using System.Drawing;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino;
using Rhino.Geometry;

namespace FieldComponents
{
	public class CreatePointCharge : GH_Component
	{
		public CreatePointCharge() : base("点电荷", "PCharge", "创建一个由点电荷引起的力场", "向量", "力场")
		{
		}
		protected override Bitmap Icon
		{
			get
			{
				return Properties.Resources.PointCharge_24x24;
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
				return new Guid("{CFFDBAF3-8D33-4b38-9CAD-C264AF9FC3F4}");
			}
		}
		protected override void RegisterInputParams(GH_InputParamManager pManager)
		{
			pManager.AddPointParameter("点", "P", "点电荷的位置", GH_ParamAccess.item);
			pManager.AddNumberParameter("电荷", "C", "点对象的电荷量", GH_ParamAccess.item, 1.0);
			pManager.AddNumberParameter("衰减", "D", "电荷电位的衰减", GH_ParamAccess.item, 2.0);
			pManager.AddBoxParameter("边界", "B", "(可选)此力场的边界", GH_ParamAccess.item);
			// Hides the viewport preview of the point input.
			pManager.HideParameter(0);
			pManager[3].Optional = true;
		}
		protected override void RegisterOutputParams(GH_OutputParamManager pManager)
		{
			pManager.AddFieldParameter("力场", "F", "由点电荷引起的力场", GH_ParamAccess.item);
		}
		protected override void SolveInstance(IGH_DataAccess DA)
		{
			Point3d location = Point3d.Unset;
			double charge = double.NaN;
			double decay = double.NaN;
			Box box = Box.Unset;
			if (!DA.GetData(0, ref location))
			{
				return;
			}
			if (!DA.GetData(1, ref charge))
			{
				return;
			}
			if (!DA.GetData(2, ref decay))
			{
				return;
			}
			// The box is optional, so its GetData result is not checked. A missing box stays
			// Box.Unset and leaves the charge unlimited.
			DA.GetData(3, ref box);
			// The three required values are validated only after all inputs are read. Any invalid
			// value returns with no message and no output. Decay is checked only for being a valid
			// double, so zero or negative values pass through.
			if (!location.IsValid)
			{
				return;
			}
			if (!RhinoMath.IsValidDouble(charge))
			{
				return;
			}
			if (!RhinoMath.IsValidDouble(decay))
			{
				return;
			}
			GH_PointCharge pointCharge = new GH_PointCharge();
			pointCharge.Location = location;
			pointCharge.Charge = charge;
			pointCharge.Decay = decay;
			if (box.IsValid)
			{
				pointCharge.IsLimited = true;
				pointCharge.Limits = box;
			}
			GH_Field field = new GH_Field();
			field.Elements.Add(pointCharge);
			DA.SetData(0, field);
		}
	}
}
