/*
 * Builds one rebar group attributes item from optional inputs and labels the component with a
 * summary of it. The spacing type is resolved first, from the explicit input or a flex-at-both
 * default. That type then decides whether the bar count or the spacing list fills Spacings. The
 * exclude type and spiral flag follow, and the Message text reflects the final values.
 */
using Grasshopper.Kernel;
using AllaTo.Tools;
using AllaTo.Types;
using System;
using System.Drawing;
using System.Linq;
using Tekla.Structures.Model;

namespace AllaTo.Components
{
    public class RebarGroupAttributesComponent : TeklaComponentBase
    {
        public RebarGroupAttributesComponent() : base(ParamInfos.RebarGroupAttributesComponent)
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddIntegerParameter(ParamInfos.NumberOfBars.Name, ParamInfos.NumberOfBars.NickName, ParamInfos.NumberOfBars.Description, GH_ParamAccess.item);
            pManager.AddNumberParameter(ParamInfos.RebarSpacings.Name, ParamInfos.RebarSpacings.NickName, ParamInfos.RebarSpacings.Description, GH_ParamAccess.list);
            pManager.AddParameter(new EnumParam<BaseRebarGroup.RebarGroupSpacingTypeEnum>(ParamInfos.RebarSpacingType, GH_ParamAccess.item));
            pManager.AddParameter(new EnumParam<BaseRebarGroup.ExcludeTypeEnum>(ParamInfos.RebarExcludeType, GH_ParamAccess.item));
            // Defaults to false, which gives polygonal stirrups when the input is unconnected.
            pManager.AddBooleanParameter(ParamInfos.SpiralStirrups.Name, ParamInfos.SpiralStirrups.NickName, ParamInfos.SpiralStirrups.Description, GH_ParamAccess.item, false);

            for (int i = 0; i < pManager.ParamCount; i++)
            {
                pManager[i].Optional = true;
            }
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddParameter(new RebarGroupAttributesParam(ParamInfos.RebarGroupAttributes, GH_ParamAccess.item));
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            var attrs = new RebarGroupAttributes();
            // Read as a plain object so that ObjectToEnumValue does the conversion; null here
            // marks that no spacing type was given, which later decides whether the bar count is
            // read.
            object spacingTypeGoo = null;
            if (!DA.GetData(ParamInfos.RebarSpacingType.Name, ref spacingTypeGoo))
            {
                spacingTypeGoo = null;
            }

            attrs.SpacingType = spacingTypeGoo.ObjectToEnumValue<BaseRebarGroup.RebarGroupSpacingTypeEnum>() ?? BaseRebarGroup.RebarGroupSpacingTypeEnum.SPACING_TYPE_EXACT_SPACE_FLEX_AT_BOTH;

            int numberOfBars = 0;
            // The count is used when no spacing type was given or EXACT_NUMBER was chosen; for
            // example, no type and NumberOfBars 5 gives EXACT_NUMBER with Spacings {5}. If
            // EXACT_NUMBER is chosen but no count is given, neither branch runs and Spacings stays
            // as constructed.
            if ((spacingTypeGoo == null || attrs.SpacingType == BaseRebarGroup.RebarGroupSpacingTypeEnum.SPACING_TYPE_EXACT_NUMBER)
                && DA.GetData(ParamInfos.NumberOfBars.Name, ref numberOfBars))
            {
                attrs.SpacingType = BaseRebarGroup.RebarGroupSpacingTypeEnum.SPACING_TYPE_EXACT_NUMBER;
                attrs.Spacings = new double[] { numberOfBars };
            }
            else if (attrs.SpacingType != BaseRebarGroup.RebarGroupSpacingTypeEnum.SPACING_TYPE_EXACT_NUMBER)
            {
                var rebarSpacings = new System.Collections.Generic.List<double>();
                // With no spacings, Spacings is left null, which CreateBaseRebarGroupComponent
                // replaces with its default spacings.
                if (!DA.GetDataList(ParamInfos.RebarSpacings.Name, rebarSpacings) || !rebarSpacings.Any())
                {
                    attrs.Spacings = null;
                }
                else
                {
                    // Several values override the chosen type: spacings 100, 150, 200 give
                    // EXACT_SPACINGS, while a single 200 keeps the selected or default type.
                    if (rebarSpacings.Count > 1)
                    {
                        attrs.SpacingType = BaseRebarGroup.RebarGroupSpacingTypeEnum.SPACING_TYPE_EXACT_SPACINGS;
                    }
                    attrs.Spacings = rebarSpacings.ToArray();
                }
            }

            object excludeTypeGoo = null;
            if (!DA.GetData(ParamInfos.RebarExcludeType.Name, ref excludeTypeGoo))
                excludeTypeGoo = null;

            // -1 is not a named member and marks the exclude type as unset;
            // CreateBaseRebarGroupComponent treats values of zero or below as unset and
            // substitutes its default.
            attrs.ExcludeType = excludeTypeGoo.ObjectToEnumValue<BaseRebarGroup.ExcludeTypeEnum>() ?? (BaseRebarGroup.ExcludeTypeEnum)(-1);

            bool isSpiralStirrups = false;
            if (!DA.GetData(ParamInfos.SpiralStirrups.Name, ref isSpiralStirrups))
                isSpiralStirrups = false;

            attrs.StirrupType = isSpiralStirrups ? RebarGroup.RebarGroupStirrupTypeEnum.STIRRUP_TYPE_SPIRAL : RebarGroup.RebarGroupStirrupTypeEnum.STIRRUP_TYPE_POLYGONAL;

            // Strips the prefixes before title-casing, so SPACING_TYPE_EXACT_SPACE_FLEX_AT_BOTH
            // becomes FLEX_AT_BOTH and SPACING_TYPE_EXACT_NUMBER becomes EXACT_NUMBER; an
            // undefined value shows a placeholder instead.
            string spacingMessage = Enum.IsDefined(attrs.SpacingType.GetType(), attrs.SpacingType) ? attrs.SpacingType.ToString().Replace("SPACING_TYPE_", "").Replace("EXACT_SPACE_", "").ToTitleCase() : "[Invalid Spacing Type]";
            // The exclude line appears only when that input was connected, so the unset -1 never
            // shows as an invalid type.
            string excludeMessage = excludeTypeGoo != null ? $"\n{(Enum.IsDefined(attrs.ExcludeType.GetType(), attrs.ExcludeType) ? attrs.ExcludeType.ToString().Replace("TYPE_", "").ToTitleCase() : "[Invalid Exclude Type]")}" : "";
            string stirrupMessage = isSpiralStirrups ? "\nSpiral" : "";
            Message = $"{spacingMessage}{excludeMessage}{stirrupMessage}";

            DA.SetData(ParamInfos.RebarGroupAttributes.Name, new RebarGroupAttributesGoo(attrs));
        }

        public override GH_Exposure Exposure => GH_Exposure.tertiary;

        protected override Bitmap Icon => Properties.Resources.IconRebarGroup;
    }
}
