/*
 * Modifies existing Tekla items by reusing the item creation component and placing a model-object
 * input ahead of its inputs.
 */
using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;
using AllaTo.Properties;
using AllaTo.Tools;

namespace AllaTo.Components
{
    public class ModifyItemComponent : CreateItemBaseComponent
    {

        /// <summary>
        /// Passes null as the base component's second argument and hides the DeleteIfInputIsEmpty
        /// option for this modifying variant.
        /// </summary>
        public ModifyItemComponent() : base(ParamInfos.ModifyItemComponent, null)
        {
            DeleteIfInputIsEmptyVisible = false;
        }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            // Registered before the base inputs so the existing item comes first, with tree access
            // and Brep as the model-object type.
            RegisterModelObjectInputParam(pManager, ParamInfos.TeklaItem, GH_ParamAccess.tree, typeof(Tekla.Structures.Model.Brep));
            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            base.RegisterOutputParams(pManager);
        }

        public override GH_Exposure Exposure => GH_Exposure.primary;

        protected override System.Drawing.Bitmap Icon => Resources.ModifyItem;
    }
}
