/*
 * Outputs the child objects of each incoming Tekla model object as a tree, with one branch per
 * object at path {iteration; i}. Parts use their part children, assemblies use their assembly
 * objects, and any other object goes to AssemblyHelper.GetChildren. The output parameter instance
 * is kept in a field so highlight and unhighlight requests on the component can be forwarded to
 * it.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using AllaTo.Tools;
using AllaTo.Types;
using Tekla.Structures.Model;

namespace AllaTo.Components
{
    public class GetChildrenComponent : DeconstructModelObjectBaseComponent
    {
        private TeklaModelObjectParam _childrenOutputParam;
        private int _childrenOutputParamIndex;
        public GetChildrenComponent() : base(Tools.ParamInfos.GetChildrenComponent)
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            RegisterModelObjectInputParam(pManager, Tools.ParamInfos.TeklaModelObject);

            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            // Built and stored before registration, because HighlightObjects and
            // UnHighlightObjects must act on this same instance.
            _childrenOutputParam =
                new TeklaModelObjectParam(Tools.ParamInfos.TeklaChildren, GH_ParamAccess.list);
            _childrenOutputParamIndex = pManager.AddParameter(_childrenOutputParam);
        }

        protected override void SolveInstance(IGH_DataAccess DA, IList<ModelObject> objects)
        {
            var iteration = DA.Iteration;

            var structure = new GH_Structure<TeklaModelObjectGoo>();
            for (var i = 0; i < objects.Count; i++)
            {
                var modelObject = objects[i];
                // The type checks pick the child source. Part is tested first, then Assembly, and
                // an object matching neither falls through to the helper.
                IEnumerable<ModelObject> children =
                    (modelObject is Part part)
                    ? part.GetPartChildren()
                    : (modelObject is Assembly assembly)
                        ? assembly.GetAssemblyObjects()
                        : Tools.AssemblyHelper.GetChildren(modelObject);
                // Each child is wrapped as TeklaModelObjectGoo. The path keeps the children of
                // different input objects in separate branches, indexed by their position in
                // objects.
                structure.AppendRange(children.Select(c => new TeklaModelObjectGoo(c)), new GH_Path(iteration, i));
            }

            DA.SetDataTree(_childrenOutputParamIndex, structure);
        }

        public override void HighlightObjects()
        {
            _childrenOutputParam.HighlightObjects();
        }

        public override void UnHighlightObjects()
        {
            _childrenOutputParam.UnHighlightObjects();
        }
        public override GH_Exposure Exposure => GH_Exposure.tertiary;

        protected override Bitmap Icon => Properties.Resources.IconGetChildren;
    }
}
