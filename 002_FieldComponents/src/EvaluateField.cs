/*
 * Evaluates a field at one point. It outputs the tensor vector there and that vector's length as
 * the strength.
 */
using System;
using System.Drawing;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;

namespace FieldComponents
{
	public class EvaluateField : GH_Component
	{
		public EvaluateField() : base("力场求值", "EvF", "求在一点处的力场值", "向量", "力场")
		{
		}
		protected override Bitmap Icon
		{
			get
			{
				return Properties.Resources.EvaluateField_24x24;
			}
		}
		public override GH_Exposure Exposure
		{
			get
			{
				return GH_Exposure.tertiary | GH_Exposure.obscure;
			}
		}
		public override Guid ComponentGuid
		{
			get
			{
				return new Guid("{A7C9F738-F8BD-4f64-8E7F-33341183E493}");
			}
		}
		protected override void RegisterInputParams(GH_InputParamManager pManager)
		{
			pManager.AddFieldParameter("力场", "F", "要求值的力场", GH_ParamAccess.item);
			pManager.AddPointParameter("点", "P", "表示求值位置的点", GH_ParamAccess.item);
		}
		protected override void RegisterOutputParams(GH_OutputParamManager pManager)
		{
			pManager.AddVectorParameter("张量", "T", "在单一位置处的力场张量", GH_ParamAccess.item);
			pManager.AddNumberParameter("强度", "S", "在单一位置处的力场强度", GH_ParamAccess.item);
		}
		protected override void SolveInstance(IGH_DataAccess DA)
		{
			GH_Field field = null;
			if (!DA.GetData(0, ref field))
			{
				return;
			}
			Point3d point = Point3d.Origin;
			if (!DA.GetData(1, ref point))
			{
				return;
			}
			// An invalid vector from TensorAt means the field could not be evaluated at this
			// point.
			Vector3d tensor = field.TensorAt(point);
			if (!tensor.IsValid)
			{
				base.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "力场无法在给定位置被求值");
				// Both outputs receive null, so each output still gets an entry for this solution
				// alongside the warning.
				DA.SetData(0, null);
				DA.SetData(1, null);
				return;
			}
			DA.SetData(0, tensor);
			// The strength is the Euclidean length of the tensor, so it is never negative.
			DA.SetData(1, tensor.Length);
		}
	}
}
