/*
 * Merges a list of fields into one. Every element of every input field is duplicated into a new
 * GH_Field, in list order and then element order.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;

namespace FieldComponents
{
	public class MergeFields : GH_Component
	{
		public MergeFields() : base("合并力场", "MergeF", "将一组力场合并成一个", "向量", "力场")
		{
		}
		protected override Bitmap Icon
		{
			get
			{
				return Properties.Resources.MergeField_24x24;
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
				return new Guid("{D9A6FBD2-2E9F-472e-8147-33BF0233A115}");
			}
		}
		protected override void RegisterInputParams(GH_InputParamManager pManager)
		{
			pManager.AddFieldParameter("力场", "F", "要合并的力场", GH_ParamAccess.list);
		}
		protected override void RegisterOutputParams(GH_OutputParamManager pManager)
		{
			pManager.AddFieldParameter("力场", "F", "已合并的力场", GH_ParamAccess.item);
		}
		protected override void SolveInstance(IGH_DataAccess DA)
		{
			List<GH_Field> fields = new List<GH_Field>();
			if (!DA.GetDataList(0, fields))
			{
				return;
			}
			GH_Field merged = new GH_Field();
			foreach (GH_Field field in fields)
			{
				foreach (IGH_FieldElement element in field.Elements)
				{
					// Duplicate gives the merged field its own element objects instead of sharing
					// them with the input fields, which differs from BreakField's handling.
					merged.Elements.Add(element.Duplicate());
				}
			}
			DA.SetData(0, merged);
		}
	}
}
