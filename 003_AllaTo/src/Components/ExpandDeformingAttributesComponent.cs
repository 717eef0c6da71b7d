/*
 * Unpacks one deforming-attributes item into ten separate number outputs. Four numbers come from
 * the deforming data (angle, second angle, cambering, shortening) and six from the X, Y and Z
 * components of the start and end point offsets. Each output is registered with default item
 * access and filled by name, so the order of the SetData calls does not matter. If the input gives
 * no item, the component returns without setting any output.
 */
using AllaTo.Tools;
using AllaTo.Types;
using System.Drawing;
using Grasshopper.Kernel;

namespace AllaTo.Components
{
    public class ExpandDeformingAttributesComponent : TeklaComponentBase
    {
        public ExpandDeformingAttributesComponent() : base(ParamInfos.ExpandDeformingAttributesComponent) { }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // The input is a custom parameter type, built from its ParamInfos entry, that carries
            // DeformingAttributesGoo values.
            pManager.AddParameter(new DeformingAttributesParam(ParamInfos.DeformingAttributes));
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            // Registration order sets the output order shown on the component. No access is given,
            // so every output is a single item.
            pManager.AddNumberParameter(ParamInfos.DeformingDataAngle.Name, ParamInfos.DeformingDataAngle.NickName, ParamInfos.DeformingDataAngle.Description);
            pManager.AddNumberParameter(ParamInfos.DeformingDataAngle2.Name, ParamInfos.DeformingDataAngle2.NickName, ParamInfos.DeformingDataAngle2.Description);
            pManager.AddNumberParameter(ParamInfos.DeformingDataCambering.Name, ParamInfos.DeformingDataCambering.NickName, ParamInfos.DeformingDataCambering.Description);
            pManager.AddNumberParameter(ParamInfos.DeformingDataShortening.Name, ParamInfos.DeformingDataShortening.NickName, ParamInfos.DeformingDataShortening.Description);
            pManager.AddNumberParameter(ParamInfos.StartPointOffsetX.Name, ParamInfos.StartPointOffsetX.NickName, ParamInfos.StartPointOffsetX.Description);
            pManager.AddNumberParameter(ParamInfos.StartPointOffsetY.Name, ParamInfos.StartPointOffsetY.NickName, ParamInfos.StartPointOffsetY.Description);
            pManager.AddNumberParameter(ParamInfos.StartPointOffsetZ.Name, ParamInfos.StartPointOffsetZ.NickName, ParamInfos.StartPointOffsetZ.Description);
            pManager.AddNumberParameter(ParamInfos.EndPointOffsetX.Name, ParamInfos.EndPointOffsetX.NickName, ParamInfos.EndPointOffsetX.Description);
            pManager.AddNumberParameter(ParamInfos.EndPointOffsetY.Name, ParamInfos.EndPointOffsetY.NickName, ParamInfos.EndPointOffsetY.Description);
            pManager.AddNumberParameter(ParamInfos.EndPointOffsetZ.Name, ParamInfos.EndPointOffsetZ.NickName, ParamInfos.EndPointOffsetZ.Description);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            DeformingAttributesGoo deformingAttributesGoo = null;
            // GetData returns false when no item is available, so nothing is set and the outputs
            // stay empty for this iteration.
            if (!DA.GetData(ParamInfos.DeformingAttributes.Name, ref deformingAttributesGoo)) return;

            // Assumes the goo wraps a non-null value; every later line dereferences it.
            var deformingAttributes = deformingAttributesGoo.Value;

            DA.SetData(ParamInfos.DeformingDataAngle.Name, deformingAttributes.DeformingData.Angle);
            DA.SetData(ParamInfos.DeformingDataAngle2.Name, deformingAttributes.DeformingData.Angle2);
            DA.SetData(ParamInfos.DeformingDataCambering.Name, deformingAttributes.DeformingData.Cambering);
            DA.SetData(ParamInfos.DeformingDataShortening.Name, deformingAttributes.DeformingData.Shortening);
            // Dx, Dy and Dz of each offset go to the X, Y and Z outputs respectively.
            DA.SetData(ParamInfos.StartPointOffsetX.Name, deformingAttributes.StartPointOffset.Dx);
            DA.SetData(ParamInfos.StartPointOffsetY.Name, deformingAttributes.StartPointOffset.Dy);
            DA.SetData(ParamInfos.StartPointOffsetZ.Name, deformingAttributes.StartPointOffset.Dz);
            DA.SetData(ParamInfos.EndPointOffsetX.Name, deformingAttributes.EndPointOffset.Dx);
            DA.SetData(ParamInfos.EndPointOffsetY.Name, deformingAttributes.EndPointOffset.Dy);
            DA.SetData(ParamInfos.EndPointOffsetZ.Name, deformingAttributes.EndPointOffset.Dz);
        }

        /// <summary>
        /// Places the component in the secondary group of its ribbon panel, apart from the primary
        /// components.
        /// </summary>
        public override GH_Exposure Exposure => GH_Exposure.secondary;

        protected override Bitmap Icon => Properties.Resources.IconExpandDeforming;
    }
}
