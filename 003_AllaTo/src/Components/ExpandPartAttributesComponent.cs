/*
 * Unpacks one part-attributes item into seven outputs: name, profile, material, finish and class
 * as text, phase as an integer, and the UDAs value on a text output. Each is written by output
 * name from the wrapped value. When the input supplies nothing, the component returns and the
 * outputs stay empty.
 */
using AllaTo.Tools;
using AllaTo.Types;
using System.Drawing;
using Grasshopper.Kernel;

namespace AllaTo.Components
{
    public class ExpandPartAttributesComponent : TeklaComponentBase
    {
        public ExpandPartAttributesComponent() : base(ParamInfos.ExpandPartAttributesComponent) { }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // The input is a custom parameter carrying PartAttributesGoo items.
            pManager.AddParameter(new PartAttributesParam(ParamInfos.PartAttributes));
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddTextParameter(ParamInfos.Name.Name, ParamInfos.Name.NickName, ParamInfos.Name.Description);
            pManager.AddTextParameter(ParamInfos.Profile.Name, ParamInfos.Profile.NickName, ParamInfos.Profile.Description);
            pManager.AddTextParameter(ParamInfos.Material.Name, ParamInfos.Material.NickName, ParamInfos.Material.Description);
            pManager.AddTextParameter(ParamInfos.Finish.Name, ParamInfos.Finish.NickName, ParamInfos.Finish.Description);
            pManager.AddTextParameter(ParamInfos.Class.Name, ParamInfos.Class.NickName, ParamInfos.Class.Description);
            // Phase is the only integer output; the rest are text.
            pManager.AddIntegerParameter(ParamInfos.Phase.Name, ParamInfos.Phase.NickName, ParamInfos.Phase.Description);
            pManager.AddTextParameter(ParamInfos.UDAOutput.Name, ParamInfos.UDAOutput.NickName, ParamInfos.UDAOutput.Description);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            PartAttributesGoo partAttributesGoo = null;
            // No item available means an early return with nothing set.
            if (!DA.GetData(ParamInfos.PartAttributes.Name, ref partAttributesGoo)) return;

            var partAttributes = partAttributesGoo.Value;

            DA.SetData(ParamInfos.Name.Name, partAttributes.Name);
            DA.SetData(ParamInfos.Profile.Name, partAttributes.Profile);
            DA.SetData(ParamInfos.Material.Name, partAttributes.Material);
            DA.SetData(ParamInfos.Finish.Name, partAttributes.Finish);
            DA.SetData(ParamInfos.Class.Name, partAttributes.Class);
            DA.SetData(ParamInfos.Phase.Name, partAttributes.Phase);
            // The UDAs value is passed as-is to the text output registered for it.
            DA.SetData(ParamInfos.UDAOutput.Name, partAttributes.UDAs);
        }

        public override GH_Exposure Exposure => GH_Exposure.secondary;

        protected override Bitmap Icon => Properties.Resources.IconExpandAttributes;
    }
}
