/*
 * Holds two components for user-defined attributes. The first reads every user property from each
 * Tekla model object into a Hashtable, parses it into an Attributes collection and outputs one
 * collection per object. The second takes one text value, parses it back into name/value pairs,
 * and outputs three parallel lists of names, values and value type names.
 */
using Grasshopper.Kernel;
using AllaTo.Tools;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Tekla.Structures.Model;

namespace AllaTo.Components
{
    public class GetAllUDAsComponent : DeconstructModelObjectBaseComponent
    {
        public GetAllUDAsComponent() : base(ParamInfos.GetAllUDAsComponent) { }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // Accepts any Tekla model object; no type filter is given.
            base.RegisterModelObjectInputParam(pManager, ParamInfos.TeklaModelObject);

            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            // The only output: a list holding one Attributes entry per input object.
            pManager.AddTextParameter(ParamInfos.UDAsOutput.Name, ParamInfos.UDAsOutput.NickName, ParamInfos.UDAsOutput.Description, GH_ParamAccess.list);
        }

        protected override void SolveInstance(IGH_DataAccess DA, IList<ModelObject> objects)
        {
            var udas = new List<Attributes>();
            foreach (var obj in objects)
            {
                // A fresh Hashtable per object keeps properties from leaking between objects.
                // GetAllUserProperties fills it through the ref argument.
                var properties = new Hashtable();
                obj.GetAllUserProperties(ref properties);

                var attributes = Tools.Attributes.Parse(properties);

                // One entry per object, in input order, so output index i matches input object i.
                udas.Add(attributes);
            }

            DA.SetDataList(ParamInfos.UDAsOutput.Name, udas);
        }

        public override GH_Exposure Exposure => GH_Exposure.tertiary;

        protected override Bitmap Icon => Properties.Resources.IconGetAllUDAs;
    }

    public class ExpandUDAsComponent : TeklaComponentBase
    {
        public ExpandUDAsComponent() : base(ParamInfos.ExpandUDAsComponent) { }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // A single text item; the list outputs below come from this one string.
            pManager.AddTextParameter(ParamInfos.UDAInput.Name, ParamInfos.UDAInput.NickName, ParamInfos.UDAInput.Description);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddTextParameter(ParamInfos.UDAName.Name, ParamInfos.UDAName.NickName, ParamInfos.UDAName.Description, GH_ParamAccess.list);
            pManager.AddGenericParameter(ParamInfos.UDAValue.Name, ParamInfos.UDAValue.NickName, ParamInfos.UDAValue.Description, GH_ParamAccess.list);
            pManager.AddTextParameter(ParamInfos.UDATypeOutput.Name, ParamInfos.UDATypeOutput.NickName, ParamInfos.UDATypeOutput.Description, GH_ParamAccess.list);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            // Stays null if the input has no data, because the GetData result is not checked.
            var inputString = (string)null;
            DA.GetData(ParamInfos.UDAInput.Name, ref inputString);

            // Null, empty or whitespace input yields one entry with a null name and value. Each
            // output then gets one null item instead of an empty list; for example, input " "
            // gives name null, value null, type null.
            var udaAttributes = !string.IsNullOrWhiteSpace(inputString) ? Tools.Attributes.Parse(inputString) : new Attributes { { null, null } };

            // All three lists enumerate the same collection in the same order, so their items line
            // up by index.
            DA.SetDataList(ParamInfos.UDAName.Name, udaAttributes.Select(u => u.Key));
            DA.SetDataList(ParamInfos.UDAValue.Name, udaAttributes.Select(u => u.Value));
            // The null-conditional gives a null type name when the value is null, instead of
            // calling GetType on null.
            DA.SetDataList(ParamInfos.UDATypeOutput.Name, udaAttributes.Select(u => u.Value?.GetType().ToShortString()));
        }

        public override GH_Exposure Exposure => GH_Exposure.secondary;

        protected override Bitmap Icon => Properties.Resources.IconExpandUDA;
    }
}
