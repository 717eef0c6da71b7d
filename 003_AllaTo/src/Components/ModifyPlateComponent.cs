/*
 * Modifies existing contour plates by reusing the plate creation component, adding a plate input
 * and a plate output ahead of its own parameters.
 */
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Parameters;
using AllaTo.Properties;
using AllaTo.Tools;

namespace AllaTo.Components
{
    public class ModifyPlateComponent : CreatePlateBaseComponent
    {
        public ModifyPlateComponent() :  base(ParamInfos.ModifyPlateComponent, null)
        {
            // The DeleteIfInputIsEmpty option is hidden for this modifying variant.
            DeleteIfInputIsEmptyVisible = false;
        }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            RegisterModelObjectInputParam(pManager, ParamInfos.TeklaPlate, GH_ParamAccess.tree, typeof(Tekla.Structures.Model.ContourPlate));
            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            // The modified plate output is registered first, before the outputs of the base
            // component.
            RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaPlate);

            base.RegisterOutputParams(pManager);
        }

        public override GH_Exposure Exposure => GH_Exposure.primary;

        protected override System.Drawing.Bitmap Icon => Resources.ModifyPlate;
    }
}
