/*
 * Splits a field into one field per element. Each element of the input is placed alone in a new
 * GH_Field, and the fields are output as a list in element order.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;

namespace FieldComponents
{
	public class BreakField : GH_Component
	{
		public BreakField() : base("打碎力场", "BreakF", "将一个力场打碎成单独的元素", "向量", "力场")
		{
		}
		protected override Bitmap Icon
		{
			get
			{
				return Properties.Resources.BreakField_24x24;
			}
		}
		public override GH_Exposure Exposure
		{
			get
			{
				return GH_Exposure.secondary;
			}
		}
		public override Guid ComponentGuid
		{
			get
			{
				return new Guid("{B27D53BC-E713-475d-81FD-71CDD8DE2E58}");
			}
		}
		protected override void RegisterInputParams(GH_InputParamManager pManager)
		{
			pManager.AddFieldParameter("力场", "F", "要打碎的力场", GH_ParamAccess.item);
		}
		protected override void RegisterOutputParams(GH_OutputParamManager pManager)
		{
			pManager.AddFieldParameter("力场", "F", "只含单个元素的力场", GH_ParamAccess.list);
		}
		protected override void SolveInstance(IGH_DataAccess DA)
		{
			GH_Field field = null;
			if (!DA.GetData(0, ref field))
			{
				return;
			}
			List<GH_Field> fields = new List<GH_Field>();
			foreach (IGH_FieldElement element in field.Elements)
			{
				GH_Field singleField = new GH_Field();
				// The element object is added as is, without Duplicate, so each output field
				// shares its element with the input field. An input field with no elements yields
				// an empty list.
				singleField.Elements.Add(element);
				fields.Add(singleField);
			}
			DA.SetDataList(0, fields);
		}
	}
}
