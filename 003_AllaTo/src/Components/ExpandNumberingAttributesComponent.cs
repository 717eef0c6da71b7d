/*
 * Unpacks one numbering-attributes item into six outputs: the part and assembly prefixes with
 * their start numbers, the cast unit type and the pour phase. Prefixes and cast unit type or pour
 * phase are sent as text, and start numbers as integers. Every output is a single item written by
 * name. Nothing is set when the input is empty.
 */
using AllaTo.Types;
using System.Drawing;
using Grasshopper.Kernel;
using AllaTo.Tools;

namespace AllaTo.Components
{
    public class ExpandNumberingAttributesComponent : TeklaComponentBase
    {
        public ExpandNumberingAttributesComponent() : base(ParamInfos.ExpandNumberingAttributesComponent) { }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // A custom parameter that carries NumberingAttributesGoo values.
            pManager.AddParameter(new NumberingAttributesParam(ParamInfos.NumberingAttributes));
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddTextParameter(ParamInfos.PartNumberPrefix.Name, ParamInfos.PartNumberPrefix.NickName, ParamInfos.PartNumberPrefix.Description);
            pManager.AddIntegerParameter(ParamInfos.PartNumberStartNumber.Name, ParamInfos.PartNumberStartNumber.NickName, ParamInfos.PartNumberStartNumber.Description);
            pManager.AddTextParameter(ParamInfos.AssemblyNumberPrefix.Name, ParamInfos.AssemblyNumberPrefix.NickName, ParamInfos.AssemblyNumberPrefix.Description);
            pManager.AddIntegerParameter(ParamInfos.AssemblyNumberStartNumber.Name, ParamInfos.AssemblyNumberStartNumber.NickName, ParamInfos.AssemblyNumberStartNumber.Description);
            pManager.AddTextParameter(ParamInfos.CastUnitType.Name, ParamInfos.CastUnitType.NickName, ParamInfos.CastUnitType.Description);
            pManager.AddTextParameter(ParamInfos.PourPhase.Name, ParamInfos.PourPhase.NickName, ParamInfos.PourPhase.Description);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            NumberingAttributesGoo numberingAttributesGoo = null;
            // Returns early, with all outputs unset, if no numbering item is supplied.
            if (!DA.GetData(ParamInfos.NumberingAttributes.Name, ref numberingAttributesGoo)) return;

            var numberingAttributes = numberingAttributesGoo.Value;

            DA.SetData(ParamInfos.PartNumberPrefix.Name, numberingAttributes.PartNumber.Prefix);
            // Start numbers go to integer outputs; prefixes go to text outputs.
            DA.SetData(ParamInfos.PartNumberStartNumber.Name, numberingAttributes.PartNumber.StartNumber);
            DA.SetData(ParamInfos.AssemblyNumberPrefix.Name, numberingAttributes.AssemblyNumber.Prefix);
            DA.SetData(ParamInfos.AssemblyNumberStartNumber.Name, numberingAttributes.AssemblyNumber.StartNumber);
            // ToString turns these two values into text so they fit the text outputs registered
            // for them.
            DA.SetData(ParamInfos.CastUnitType.Name, numberingAttributes.CastUnitType.ToString());
            DA.SetData(ParamInfos.PourPhase.Name, numberingAttributes.PourPhase.ToString());
        }

        /// <summary>
        /// Shown in the secondary group, like the other expand components.
        /// </summary>
        public override GH_Exposure Exposure => GH_Exposure.secondary;

        protected override Bitmap Icon => Properties.Resources.IconExpandNumbering;
    }
}
