/*
 * Takes Tekla component objects and outputs, as two parallel lists, the string from
 * GetComponentString and the text from GetComponentDescription for each one. The component is
 * hidden from the toolbar and uses the old icon.
 */
using AllaTo.Catalog;
using AllaTo.Tools;
using System.Linq;

namespace AllaTo.Components
{
    public class GetComponentComponent : DeconstructModelObjectBaseComponent
    {
        public GetComponentComponent() : base(ParamInfos.GetComponentComponent) { }

        protected override void RegisterInputParams(Grasshopper.Kernel.GH_Component.GH_InputParamManager pManager)
        {
            // This is registered before the base inputs, so the component input comes first; the
            // accepted type is BaseComponent.
            RegisterModelObjectInputParam(pManager, ParamInfos.TeklaComponent, typeof(Tekla.Structures.Model.BaseComponent));
            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(Grasshopper.Kernel.GH_Component.GH_OutputParamManager pManager)
        {
            // The model-object output is registered first, then the item and description outputs,
            // then whatever the base adds.
            RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaComponent);
            pManager.AddTextParameter(ParamInfos.ComponentItem.Name, ParamInfos.ComponentItem.NickName,
                ParamInfos.ComponentItem.Description, Grasshopper.Kernel.GH_ParamAccess.list);
            pManager.AddTextParameter(ParamInfos.ComponentDescritpion.Name, ParamInfos.ComponentDescritpion.NickName,
                ParamInfos.ComponentDescritpion.Description, Grasshopper.Kernel.GH_ParamAccess.list);

            base.RegisterOutputParams(pManager);
        }

        /// <summary>
        /// The main logic for solving an instance.
        /// </summary>
        /// <param name="DA">The data holder.</param>
        /// <param name="objects">The retrieved objects.</param>
        protected override void SolveInstance(Grasshopper.Kernel.IGH_DataAccess DA,
            System.Collections.Generic.IList<Tekla.Structures.Model.ModelObject> objects)
        {
            // The cast is lazy: each Select below re-enumerates it when SetDataList consumes the
            // result. A non-BaseComponent element throws at that point.
            var components = objects.Cast<Tekla.Structures.Model.BaseComponent>();

            var cpKeys = components.Select(c => c.GetComponentString());
            var cpValues = components.Select(c => c.GetComponentDescription());

            // Both lists are built from the same input order, so the key and description at the
            // same index belong to the same component.
            DA.SetDataList(ParamInfos.ComponentItem.Name, cpKeys);
            DA.SetDataList(ParamInfos.ComponentDescritpion.Name, cpValues);
        }

        public override Grasshopper.Kernel.GH_Exposure Exposure => Grasshopper.Kernel.GH_Exposure.hidden;

        protected override System.Drawing.Bitmap Icon => Properties.Resources.IconOld;
    }
}
