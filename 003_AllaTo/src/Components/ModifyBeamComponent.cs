/*
 * A beam component built on the shared beam-creation base. It registers a Tekla beam as its first
 * input and first output ahead of the base's parameters, and its constructor passes the BEAM beam
 * type to the base.
 */
using Grasshopper.Kernel;
using AllaTo.Tools;
using AllaTo.Types;
using System.Drawing;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;

namespace AllaTo.Components
{
    public class ModifyBeamComponent : CreateBeamBaseComponent
    {
        /// <summary>
        /// The base receives this component's ParamInfos entry, null and the BEAM beam type.
        /// </summary>
        public ModifyBeamComponent() : base(ParamInfos.ModifyBeamComponent, null, Beam.BeamTypeEnum.BEAM) { }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            base.RegisterModelObjectInputParam(pManager, ParamInfos.TeklaBeam);

            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            // Registered before the base outputs, so the beam is the first output, matching its
            // position among the inputs.
            base.RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaBeam);

            base.RegisterOutputParams(pManager);
        }

        public override GH_Exposure Exposure => GH_Exposure.primary;

        protected override Bitmap Icon => Properties.Resources.SteelBeam;
    }
}
