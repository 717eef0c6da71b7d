/*
 * Concrete variant of the shared item-creation component. It passes the concrete parameter
 * descriptions and default part attributes to the base, and sets its own icon and primary
 * exposure.
 */
using Grasshopper.Kernel;
using AllaTo.Properties;
using AllaTo.Tools;
using AllaTo.Types;
using System.Drawing;

namespace AllaTo.Components
{
    public class CreateConcreteItemComponent : CreateItemBaseComponent
    {
        public CreateConcreteItemComponent() : base(ParamInfos.CreateConcreteItemComponent, DefaultAttributes.ConcreteItem)
        {

        }

        public override GH_Exposure Exposure => GH_Exposure.primary;

        protected override Bitmap Icon => Resources.ConcreteItem;
        
    }
}
