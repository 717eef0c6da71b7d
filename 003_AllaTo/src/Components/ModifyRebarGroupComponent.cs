/*
 * Modifies existing rebar groups by reusing the rebar group creation component and adding a rebar
 * group input ahead of its inputs.
 */
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using AllaTo.Properties;
using AllaTo.Tools;

namespace AllaTo.Components
{
    public class ModifyRebarGroupComponent : CreateRebarGroupComponent
    {
       
        public ModifyRebarGroupComponent() :  base(ParamInfos.ModifyRebarGroupComponent)
        {
            // The DeleteIfInputIsEmpty option is hidden for this modifying variant.
            DeleteIfInputIsEmptyVisible = false;
        }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            // Uses list access, unlike the tree access of the item and plate variants, and comes
            // first because it is registered before the base call.
            RegisterModelObjectInputParam(pManager, ParamInfos.TeklaRebarGroup, GH_ParamAccess.list, typeof(Tekla.Structures.Model.RebarGroup));
            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            base.RegisterOutputParams(pManager);
        }

        public override GH_Exposure Exposure => GH_Exposure.primary;

        protected override System.Drawing.Bitmap Icon => Resources.ModifyReinforcement;
    }
}
