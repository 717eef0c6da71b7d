/*
 * Assembles a PartAttributes value from seven optional inputs: name, profile, material, finish,
 * class, phase and a user-defined-attribute text. Each input that is not given leaves its field
 * null. The text is parsed into UDAs, and a parse failure stops the solve with a warning and no
 * output. The result is wrapped in a PartAttributesGoo for downstream part components.
 */
using System;
using System.Drawing;
using Grasshopper.Kernel;
using AllaTo.Tools;
using AllaTo.Types;
using Tekla.Structures.Geometry3d;

namespace AllaTo.Components
{
    public class PartAttributesComponent : TeklaComponentBase
    {
        public PartAttributesComponent()
          : base(ParamInfos.PartAttributesComponent)
        {

        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddTextParameter(ParamInfos.Name.Name, ParamInfos.Name.NickName, ParamInfos.Name.Description, GH_ParamAccess.item);
            pManager.AddTextParameter(ParamInfos.Profile.Name, ParamInfos.Profile.NickName, ParamInfos.Profile.Description, GH_ParamAccess.item);
            pManager.AddTextParameter(ParamInfos.Material.Name, ParamInfos.Material.NickName, ParamInfos.Material.Description, GH_ParamAccess.item);
            pManager.AddTextParameter(ParamInfos.Finish.Name, ParamInfos.Finish.NickName, ParamInfos.Finish.Description, GH_ParamAccess.item);
            pManager.AddTextParameter(ParamInfos.Class.Name, ParamInfos.Class.NickName, ParamInfos.Class.Description, GH_ParamAccess.item);
            pManager.AddIntegerParameter(ParamInfos.Phase.Name, ParamInfos.Phase.NickName, ParamInfos.Phase.Description, GH_ParamAccess.item);
            pManager.AddTextParameter(ParamInfos.UDAInput.Name, ParamInfos.UDAInput.NickName, ParamInfos.UDAInput.Description, GH_ParamAccess.item);

            // Covers every input registered above, since this method does not call the base
            // registration.
            for (int i = 0; i < pManager.ParamCount; i++)
            {
                pManager[i].Optional = true;
            }
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddParameter(new PartAttributesParam(ParamInfos.PartAttributes, GH_ParamAccess.item));
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            var partAttributes = new PartAttributes();

            // GetData writes straight into the field by reference, and on failure the field is
            // explicitly reset to null so an unset input stays distinct from a supplied value.
            if (!DA.GetData(ParamInfos.Name.Name, ref partAttributes.Name))
            {
                partAttributes.Name = null;
            }

            if (!DA.GetData(ParamInfos.Profile.Name, ref partAttributes.Profile))
            {
                partAttributes.Profile = null;
            }

            if (!DA.GetData(ParamInfos.Material.Name, ref partAttributes.Material))
            {
                partAttributes.Material = null;
            }

            if (!DA.GetData(ParamInfos.Finish.Name, ref partAttributes.Finish))
            {
                partAttributes.Finish = null;
            }

            if (!DA.GetData(ParamInfos.Class.Name, ref partAttributes.Class))
            {
                partAttributes.Class = null;
            }

            if (!DA.GetData(ParamInfos.Phase.Name, ref partAttributes.Phase))
            {
                // Assigning null here requires Phase to be a nullable type, which lets an empty
                // phase input be told apart from phase 0.
                partAttributes.Phase = null;
            }

            string udaInput = null;

            // UDAs are parsed only when text is supplied; otherwise the UDAs field is left as the
            // new object set it.
            if (DA.GetData(ParamInfos.UDAInput.Name, ref udaInput))
            {
                try
                {
                    partAttributes.UDAs = Tools.Attributes.Parse(udaInput, true);
                }
                catch (Exception e)
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, $"UDA parsing error: {e.Message}");
                    // Returning before SetData leaves the output empty for this solve instead of
                    // passing on attributes with no UDAs.
                    return;
                }
            }

            DA.SetData(ParamInfos.PartAttributes.Name, new PartAttributesGoo(partAttributes));
        }

        public override GH_Exposure Exposure => GH_Exposure.secondary;

        protected override System.Drawing.Bitmap Icon => Properties.Resources.IconAttributes;
    }
}
