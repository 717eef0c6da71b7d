/*
 * Builds one CoverAttributes value from six optional inputs and outputs it wrapped in
 * CoverAttributesGoo. Missing inputs fall back to defaults: an empty offset list, zero offsets and
 * the enum's default member. The from-plane input takes up to two numbers, and runtime messages
 * note when the input should be grafted.
 */
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Grasshopper.Kernel;
using AllaTo.Properties;
using AllaTo.Tools;
using AllaTo.Types;
using static Tekla.Structures.Model.Reinforcement;

namespace AllaTo.Components
{
    public class CoverAttributesComponent : TeklaComponentBase
    {
        public CoverAttributesComponent() : base(ParamInfos.CoverAttributesComponent) { }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddNumberParameter(ParamInfos.OnPlaneOffsets.Name, ParamInfos.OnPlaneOffsets.NickName, ParamInfos.OnPlaneOffsets.Description, GH_ParamAccess.list);
            pManager.AddNumberParameter(ParamInfos.FromPlaneOffset.Name, ParamInfos.FromPlaneOffset.NickName, ParamInfos.FromPlaneOffset.Description, GH_ParamAccess.list);
            pManager.AddNumberParameter(ParamInfos.StartPointOffsetValue.Name, ParamInfos.StartPointOffsetValue.NickName, ParamInfos.StartPointOffsetValue.Description);
            pManager.AddNumberParameter(ParamInfos.EndPointOffsetValue.Name, ParamInfos.EndPointOffsetValue.NickName, ParamInfos.EndPointOffsetValue.Description);
            pManager.AddParameter(new EnumParam<RebarOffsetTypeEnum>(ParamInfos.StartPointOffsetType, GH_ParamAccess.item));
            pManager.AddParameter(new EnumParam<RebarOffsetTypeEnum>(ParamInfos.EndPointOffsetType, GH_ParamAccess.item));

            // Every input is optional, so the component still solves with nothing connected and
            // each value falls back to a default below.
            for (var i = 0; i < pManager.ParamCount; i++)
            {
                pManager[i].Optional = true;
            }
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddParameter(new CoverAttributesParam(ParamInfos.CoverAttributes, GH_ParamAccess.item));
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            var coverAttributes = new CoverAttributes();

            var onPlaneOffsets = new List<double>();
            // If the read fails or returns an empty list, OnPlaneOffsets is set to an empty
            // ArrayList rather than left null.
            if (DA.GetDataList(ParamInfos.OnPlaneOffsets.Name, onPlaneOffsets) && onPlaneOffsets.Any())
            {
                coverAttributes.OnPlaneOffsets = new ArrayList(onPlaneOffsets);
            }
            else
            {
                coverAttributes.OnPlaneOffsets = new ArrayList();
            }

            var fromPlaneOffsets = new List<double>();
            if (DA.GetDataList(ParamInfos.FromPlaneOffset.Name, fromPlaneOffsets) && fromPlaneOffsets.Any())
            {
                // The first value sets both the general and the start offset, and the second
                // value, if present, sets the end. For [25, 40] this gives 25, 25 and 40; for [25]
                // all three are 25. Values after the second are ignored, with a warning.
                coverAttributes.FromPlaneOffset = fromPlaneOffsets[0];
                coverAttributes.StartFromPlaneOffset = fromPlaneOffsets[0];
                coverAttributes.EndFromPlaneOffset = fromPlaneOffsets.Count > 1 ? fromPlaneOffsets[1] : fromPlaneOffsets[0];
                if (fromPlaneOffsets.Count == 2)
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "To assign these values to different rebars you need to graft the input.");
                if (fromPlaneOffsets.Count > 2)
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "There are more than two From Plane offset values. To assign these values to different rebars you need to graft the input.");
            }
            else
            {
                // With no from-plane input, all three offsets are explicitly zeroed.
                coverAttributes.FromPlaneOffset = 0;
                coverAttributes.StartFromPlaneOffset = 0;
                coverAttributes.EndFromPlaneOffset = 0;
            }

            // GetData writes straight into the field through ref. If the read fails, the field is
            // reset to 0.
            if (!DA.GetData(ParamInfos.StartPointOffsetValue.Name, ref coverAttributes.StartPointOffsetValue))
                coverAttributes.StartPointOffsetValue = 0;
            if (!DA.GetData(ParamInfos.EndPointOffsetValue.Name, ref coverAttributes.EndPointOffsetValue))
                coverAttributes.EndPointOffsetValue = 0;

            object startPointOffsetType = null;
            if (!DA.GetData(ParamInfos.StartPointOffsetType.Name, ref startPointOffsetType))
                startPointOffsetType = null;
            // ObjectToEnumValue yields a nullable value; when it is null, for example because
            // nothing was read, the enum's default member is used.
            coverAttributes.StartPointOffsetType = startPointOffsetType.ObjectToEnumValue<RebarOffsetTypeEnum>() ?? default(RebarOffsetTypeEnum);

            object endPointOffsetType = null;
            if (!DA.GetData(ParamInfos.EndPointOffsetType.Name, ref endPointOffsetType))
                endPointOffsetType = null;
            // The end type follows the same fallback as the start type.
            coverAttributes.EndPointOffsetType = endPointOffsetType.ObjectToEnumValue<RebarOffsetTypeEnum>() ?? default(RebarOffsetTypeEnum);

            DA.SetData(ParamInfos.CoverAttributes.Name, new CoverAttributesGoo(coverAttributes));
        }

        public override GH_Exposure Exposure => GH_Exposure.tertiary;
        protected override Bitmap Icon => Resources.IconRebarCover;
    }
}
