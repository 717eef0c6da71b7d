/*
 * Defines a hidden steel-item creation component. It reuses CreateItemBaseComponent with the
 * general item component info and the steel-item default attributes.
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
    public class CreateSteelItemComponentOLD : CreateItemBaseComponent
    {
        /// <summary>
        /// False tells the base class not to add its deforming-attributes input.
        /// </summary>
        public override bool ShowDeformingAttributesInput { get => false; }

        public CreateSteelItemComponentOLD() : base(ParamInfos.CreateItemComponent, DefaultAttributes.SteelItem)
        {
        }

        public override GH_Exposure Exposure { get => GH_Exposure.hidden; }

        protected override System.Drawing.Bitmap Icon
        {
            get { return AllaTo.Properties.Resources.SteelItem; }
        }
    }
}
