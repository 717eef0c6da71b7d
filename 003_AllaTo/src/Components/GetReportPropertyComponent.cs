/*
 * Reads a named report property from each Tekla model object and outputs the values as a list in
 * the same order as the objects. The property type input, which defaults to auto, is passed to
 * AttributesReader. For component objects whose report property is null, the component attribute
 * with the same name is tried instead.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using Grasshopper.Kernel;
using AllaTo.Tools;
using AllaTo.Types;
using Tekla.Structures.Model;
using static AllaTo.Tools.AttributesReader;

namespace AllaTo.Components
{
    public class GetReportPropertyComponent : DeconstructModelObjectBaseComponent
    {
        public GetReportPropertyComponent() : base(ParamInfos.GetReportPropertyComponent)
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            this.RegisterModelObjectInputParam(pManager, ParamInfos.TeklaModelObject);
            pManager.AddTextParameter(ParamInfos.ReportPropertyName.Name, ParamInfos.ReportPropertyName.NickName, ParamInfos.ReportPropertyName.Description, GH_ParamAccess.item);
            pManager.AddParameter(new EnumParam<AttributesReader.AttributeTypeEnum>(ParamInfos.ReportPropertyType,
                GH_ParamAccess.item, AttributesReader.AttributeTypeEnum.auto));
            pManager[pManager.ParamCount - 1].Optional = true;
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddGenericParameter(ParamInfos.ReportPropertyValue.Name, ParamInfos.ReportPropertyValue.NickName, ParamInfos.ReportPropertyValue.Description, GH_ParamAccess.list);
        }

        protected override void SolveInstance(IGH_DataAccess DA, IList<ModelObject> objects)
        {
            string propertyName = null;
            if (!DA.GetData(ParamInfos.ReportPropertyName.Name, ref propertyName))
                return;
            // Surrounding spaces are removed, so a name typed with padding still matches.
            propertyName = propertyName.Trim();

            IConvertible propertyType = null;
            DA.GetData(ParamInfos.ReportPropertyType.Name, ref propertyType);
            // When the conversion yields null, for example with no type given, the type falls back
            // to auto.
            AttributesReader.AttributeTypeEnum type = propertyType.ObjectToEnumValue<AttributesReader.AttributeTypeEnum>() ?? AttributeTypeEnum.auto;

            List<object> values = new List<object>();

            // Null results are still added, so output index i always matches input object i. For
            // example, objects [beam, component] where only the component's attribute exists give
            // [null, value].
            foreach (var obj in objects)
            {
                var value = AttributesReader.GetReportPropertyValue(obj, propertyName, type);
                if (value == null && obj is BaseComponent)
                    value = AttributesReader.GetComponentAttributeValue(obj as BaseComponent, propertyName, type);
                values.Add(value);
            }

            DA.SetDataList(ParamInfos.ReportPropertyValue.Name, values);
        } 

        public override GH_Exposure Exposure => GH_Exposure.tertiary;
        protected override Bitmap Icon => Properties.Resources.IconGetReportProperty;
    }
}
