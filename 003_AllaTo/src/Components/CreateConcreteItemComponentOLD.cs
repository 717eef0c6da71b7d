/*
 * Defines a hidden concrete-item creation component. All input, output and solving behaviour comes
 * from CreateItemBaseComponent, supplied with the concrete-item default attributes and component
 * info.
 */
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
//using Grasshopper.Utility;
using AllaTo.Tools;
using Rhino.Geometry;
using Rhino.Geometry.Intersect;
using Tekla.Structures.Datatype;
using Tekla.Structures.Drawing.UI;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;
using Rhino;

namespace AllaTo.Components
{
    public class CreateConcreteItemComponentOLD : CreateItemBaseComponent
    {
        /// <summary>
        /// Returning false asks the base class to leave out its deforming-attributes input for this
        /// component.
        /// </summary>
        public override bool ShowDeformingAttributesInput { get => false;  }
        public CreateConcreteItemComponentOLD () : base(ParamInfos.CreateConcreteItemComponent, DefaultAttributes.ConcreteItem)
        {
        }

        public override GH_Exposure Exposure { get => GH_Exposure.hidden; }

        protected override System.Drawing.Bitmap Icon
        {
            get { return AllaTo.Properties.Resources.ConcreteItem; }
        }
    }
}
