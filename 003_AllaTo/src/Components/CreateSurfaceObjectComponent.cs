using Grasshopper.Kernel;
using AllaTo.Tools;
using Tekla.Structures.Model;
using Tekla.Structures.Model.UI;

namespace AllaTo.Components
{
    /// <summary>
    /// Base component for creation of surface objects (eg. Wall, ConcSlab, Panel etc.)
    /// NOTE:   All TS surface objects are derived from <see cref="Beam"/> which provides
    ///         the functionality of the <see cref="CreateSurfaceObjectComponent"/>.
    /// </summary>
    public abstract class CreateSurfaceObjectComponent : CreateBeamBaseComponent
    {
        public CreateSurfaceObjectComponent()
            :base(ParamInfos.CreateSurfaceObjectComponent, DefaultAttributes.ConcreteBeam, Beam.BeamTypeEnum.BEAM)
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            // The model object output is registered before the base outputs, so it is always the
            // first output.
            RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaBeam);
            base.RegisterOutputParams(pManager);
        }

        public override Grasshopper.Kernel.GH_Exposure Exposure
        {
            get
            {
                return GH_Exposure.primary;
            }
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return Properties.Resources.ConcreteSlab; }
        }
    }
}
