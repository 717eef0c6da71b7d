/*
 * Steel variant of the item-creation component, passing the item parameter descriptions and steel
 * default attributes to the shared base, with its own icon and exposure.
 */
using Grasshopper.Kernel;
using AllaTo.Properties;
using AllaTo.Tools;
using AllaTo.Types;
using System.Drawing;

namespace AllaTo.Components
{
    public class CreateSteelItemComponent : CreateItemBaseComponent
    {
        public CreateSteelItemComponent() : base(ParamInfos.CreateItemComponent, DefaultAttributes.SteelItem)
        {
        }

        public override GH_Exposure Exposure => GH_Exposure.primary;

        protected override Bitmap Icon => Resources.SteelItem;
    }
}
