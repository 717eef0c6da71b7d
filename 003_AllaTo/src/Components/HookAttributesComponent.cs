/*
 * Builds one set of rebar hook attributes from the optional shape, angle, radius and length
 * inputs, filling in defaults when an input is absent. The same values are copied to both the
 * start and the end hook. The result is output as HookAttributesGoo, and the component message
 * shows the chosen shape name.
 */
using System.Drawing;
using Grasshopper.Kernel;
using AllaTo.Types;
using AllaTo.Tools;
using Tekla.Structures.Model;
using System.Windows.Forms;

namespace AllaTo.Components
{
    public class HookAttributesComponent : TeklaComponentBase
    {
        public HookAttributesComponent() : base(ParamInfos.HookAttributesComponent)
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddParameter(new EnumParam<RebarHookData.RebarHookShapeEnum>(ParamInfos.HookShape, GH_ParamAccess.item));
            pManager.AddNumberParameter(ParamInfos.HookAngle.Name, ParamInfos.HookAngle.NickName, ParamInfos.HookAngle.Description, GH_ParamAccess.item);
            pManager.AddNumberParameter(ParamInfos.HookRadius.Name, ParamInfos.HookRadius.NickName, ParamInfos.HookRadius.Description, GH_ParamAccess.item);
            pManager.AddNumberParameter(ParamInfos.HookLength.Name, ParamInfos.HookLength.NickName, ParamInfos.HookLength.Description, GH_ParamAccess.item);
            // Runs after all four inputs are added, so every input is optional and the defaults
            // below cover anything left unconnected.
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
            var rebarHook = new HookAttributesPrimitive();
            // GetData writes straight into the primitive's field through the ref. When it returns
            // false, the default assigned in the branch is used instead.
            if (!DA.GetData(ParamInfos.HookShape.Name, ref rebarHook.StartHookShape))
            {
                // An unconnected shape falls back to CUSTOM_HOOK, and the numeric values fall back
                // to 0 below.
                rebarHook.StartHookShape = RebarHookData.RebarHookShapeEnum.CUSTOM_HOOK;
            }

            if (!DA.GetData(ParamInfos.HookAngle.Name, ref rebarHook.StartHookAngle))
            {
                rebarHook.StartHookAngle = 0;
            }

            if (!DA.GetData(ParamInfos.HookRadius.Name, ref rebarHook.StartHookRadius))
            {
                rebarHook.StartHookRadius = 0;
            }

            if (!DA.GetData(ParamInfos.HookLength.Name, ref rebarHook.StartHookLength))
            {
                rebarHook.StartHookLength = 0;
            }

            // The end hook mirrors the start hook, so one set of inputs defines both ends of the
            // bar.
            rebarHook.EndHookShape = rebarHook.StartHookShape;
            rebarHook.EndHookAngle = rebarHook.StartHookAngle;
            rebarHook.EndHookRadius = rebarHook.StartHookRadius;
            rebarHook.EndHookLength = rebarHook.StartHookLength;

            // Only the substring "HOOK_" is removed before title-casing. A name such as
            // CUSTOM_HOOK therefore keeps its full text, because its "HOOK" has no trailing
            // underscore.
            base.Message = EnumHelpers.ToTitleCase(EnumHelpers.ObjectToEnumValue<RebarHookData.RebarHookShapeEnum>(rebarHook.StartHookShape).ToString().Replace("HOOK_", ""));
            DA.SetData(ParamInfos.HookAttributes.Name, new HookAttributesGoo(rebarHook.GetAttributes()));
        }

        public override GH_Exposure Exposure => GH_Exposure.tertiary;

        protected override Bitmap Icon => Properties.Resources.IconRebarHook;
    }
}
