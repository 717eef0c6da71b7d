/*
 * Creates plates from the inherited plate-base inputs and the plate default attributes, adding
 * only a plate model-object output.
 */
using System.Drawing;
using Grasshopper.Kernel;
using AllaTo.Tools;

namespace AllaTo.Components
{
    public class CreatePlateComponent : CreatePlateBaseComponent
    {
        public CreatePlateComponent()
          : base(ParamInfos.CreatePlateComponent, DefaultAttributes.Plate)
        {

        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // Adds no inputs of its own; every input comes from the plate base.
            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            // Registered before the base outputs, so the plate output is the first output.
            RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaPlate);
            base.RegisterOutputParams(pManager);
        }

        public override GH_Exposure Exposure => GH_Exposure.primary;

        protected override System.Drawing.Bitmap Icon => Properties.Resources.SteelPlate;
    }
}
