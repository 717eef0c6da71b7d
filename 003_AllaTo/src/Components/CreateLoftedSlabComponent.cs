/*
 * Defines two lofted-plate creation components, one for slabs and one for plates. Both defer all
 * solving to CreateLoftedPlateBaseComponent. They differ only in component info, default
 * attributes, the model-object output they register first, and the icon.
 */
using Grasshopper.Kernel;
using AllaTo.Types;
using Rhino.Geometry;
using AllaTo.Tools;
using Tekla.Structures.Model;

namespace AllaTo.Components
{
    public class CreateLoftedSlabComponent : CreateLoftedPlateBaseComponent
    {
        public CreateLoftedSlabComponent() : base(ParamInfos.CreateLoftedSlabComponent, DefaultAttributes.Slab)
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // Adds nothing of its own; the input set is exactly the base class's.
            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            // Registered before the base outputs, so the created slab comes first in the output
            // list.
            RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaLoftedSlab);
            base.RegisterOutputParams(pManager);
        }


        public override GH_Exposure Exposure { get => GH_Exposure.primary; }

        protected override System.Drawing.Bitmap Icon
        {
            get { return AllaTo.Properties.Resources.LoftedSlab; }
        }
    }

    public class CreateLoftedPlateComponent : CreateLoftedPlateBaseComponent
    {
        public CreateLoftedPlateComponent() : base(ParamInfos.CreateLoftedPlateComponent, DefaultAttributes.Plate)
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            // As with the slab, the plate output is registered ahead of the base class's outputs.
            RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaLoftedPlate);
            base.RegisterOutputParams(pManager);
        }


        public override GH_Exposure Exposure { get => GH_Exposure.primary; }

        protected override System.Drawing.Bitmap Icon
        {
            get { return AllaTo.Properties.Resources.LoftedPlate; }
        }
    }
}
