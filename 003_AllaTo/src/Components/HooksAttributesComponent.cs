/*
 * Collects optional start and end hook settings (shape, angle, radius and length for each end)
 * into one hook attributes item. Each input is read into a HookAttributesPrimitive, with a missing
 * shape stored as null and a missing number stored as 0. The primitive's GetAttributes result is
 * then wrapped in HookAttributesGoo as the single output.
 */
using Grasshopper.Kernel;
using AllaTo.Tools;
using AllaTo.Types;
using System.Drawing;

namespace AllaTo.Components
{
	public class HooksAttributesComponent : TeklaComponentBase
	{
		public HooksAttributesComponent() : base(ParamInfos.HooksAttributesComponent)
		{
		}

		protected override void RegisterInputParams(GH_InputParamManager pManager)
		{
			pManager.AddParameter(new EnumParam<Tekla.Structures.Model.RebarHookData.RebarHookShapeEnum>(ParamInfos.StartHookShape, GH_ParamAccess.item));
			pManager.AddNumberParameter(ParamInfos.StartHookAngle.Name, ParamInfos.StartHookAngle.NickName, ParamInfos.StartHookAngle.Description, GH_ParamAccess.item);
			pManager.AddNumberParameter(ParamInfos.StartHookRadius.Name, ParamInfos.StartHookRadius.NickName, ParamInfos.StartHookRadius.Description, GH_ParamAccess.item);
			pManager.AddNumberParameter(ParamInfos.StartHookLength.Name, ParamInfos.StartHookLength.NickName, ParamInfos.StartHookLength.Description, GH_ParamAccess.item);

			pManager.AddParameter(new EnumParam<Tekla.Structures.Model.RebarHookData.RebarHookShapeEnum>(ParamInfos.EndHookShape, GH_ParamAccess.item));
			pManager.AddNumberParameter(ParamInfos.EndHookAngle.Name, ParamInfos.EndHookAngle.NickName, ParamInfos.EndHookAngle.Description, GH_ParamAccess.item);
			pManager.AddNumberParameter(ParamInfos.EndHookRadius.Name, ParamInfos.EndHookRadius.NickName, ParamInfos.EndHookRadius.Description, GH_ParamAccess.item);
			pManager.AddNumberParameter(ParamInfos.EndHookLength.Name, ParamInfos.EndHookLength.NickName, ParamInfos.EndHookLength.Description, GH_ParamAccess.item);

			// Runs after all eight inputs are registered, so every one of them is optional and the
			// component still solves with nothing connected.
			for (int i = 0; i < pManager.ParamCount; i++)
			{
				pManager[i].Optional = true;
			}
		}

		protected override void RegisterOutputParams(GH_OutputParamManager pManager)
		{
			pManager.AddParameter(new HookAttributesParam(ParamInfos.HookAttributes, GH_ParamAccess.item));
		}

		protected override void SolveInstance(IGH_DataAccess DA)
		{
			// GetData writes straight into the primitive's fields by ref; each failed read is
			// followed by an explicit reset, so an unconnected input ends as null or 0 regardless
			// of the field's prior value.
			var attrs = new HookAttributesPrimitive();

			if (!DA.GetData(ParamInfos.StartHookShape.Name, ref attrs.StartHookShape))
			{
				attrs.StartHookShape = null;
			}

			if (!DA.GetData(ParamInfos.StartHookAngle.Name, ref attrs.StartHookAngle))
			{
				attrs.StartHookAngle = 0d;
			}

			if (!DA.GetData(ParamInfos.StartHookRadius.Name, ref attrs.StartHookRadius))
			{
				attrs.StartHookRadius = 0d;
			}

			if (!DA.GetData(ParamInfos.StartHookLength.Name, ref attrs.StartHookLength))
			{
				attrs.StartHookLength = 0d;
			}

			if (!DA.GetData(ParamInfos.EndHookShape.Name, ref attrs.EndHookShape))
			{
				attrs.EndHookShape = null;
			}

			if (!DA.GetData(ParamInfos.EndHookAngle.Name, ref attrs.EndHookAngle))
			{
				attrs.EndHookAngle = 0d;
			}

			if (!DA.GetData(ParamInfos.EndHookRadius.Name, ref attrs.EndHookRadius))
			{
				attrs.EndHookRadius = 0d;
			}

			if (!DA.GetData(ParamInfos.EndHookLength.Name, ref attrs.EndHookLength))
			{
				attrs.EndHookLength = 0d;
			}

			// Builds the output from all eight fields at once, so start and end settings always
			// travel together in a single item.
			DA.SetData(ParamInfos.HookAttributes.Name, new HookAttributesGoo(attrs.GetAttributes()));
		}

		/// <summary>
		/// Places the component in the third group of its toolbar panel, alongside
		/// RebarGroupAttributesComponent.
		/// </summary>
		public override GH_Exposure Exposure => GH_Exposure.tertiary;

		protected override Bitmap Icon => Properties.Resources.IconRebarHooks;
	}
}
