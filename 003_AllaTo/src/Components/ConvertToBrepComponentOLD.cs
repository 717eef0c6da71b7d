/*
 * Turns each incoming Tekla model object into valid Rhino Breps and writes them as a tree. The
 * Breps of object i go under path {iteration; i}, so each output branch lines up with one input
 * object. An object yielding no valid Brep raises an error and gets a single null entry, which
 * keeps its branch present. The _recursive and _splitComponents fields are never assigned here, so
 * the conversion always receives false and true.
 */
using System.Drawing;
using System.Linq;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using AllaTo.Tools;
using AllaTo.Types;
using Tekla.Structures.Model;

namespace AllaTo.Components
{
    public class ConvertToBrepComponentOLD : DeconstructModelObjectBaseComponent
    {
        private bool _recursive;
        private int _brepParamIndex;
        private bool _splitComponents = true;
        public ConvertToBrepComponentOLD() : base(ParamInfos.ConvertToBrepComponent)
        {
        }
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            RegisterModelObjectInputParam(pManager, ParamInfos.TeklaModelObject, typeof(ModelObject));

            base.RegisterInputParams(pManager);
        }
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            base.RegisterOutputParams(pManager);
            // The returned index is kept so SolveInstance writes to this output and not to any
            // output the base class registered first.
            _brepParamIndex = pManager.AddBrepParameter(ParamInfos.SolidBrep.Name, ParamInfos.SolidBrep.NickName,
                ParamInfos.SolidBrep.Description, GH_ParamAccess.tree);
        }
        protected override void SolveInstance(IGH_DataAccess DA, System.Collections.Generic.IList<ModelObject> objects)
        {
            var iteration = DA.Iteration;

            var structure = new GH_Structure<GH_Brep>();
            for (var i = 0; i < objects.Count; i++)
            {
                var modelObject = objects[i];
                var breps = GeometryTekla2Rhino.GetBreps(modelObject,
                        _splitComponents, _recursive)
                    .Where(b => b.IsValid).Select(b => new GH_Brep(b)).ToList();
                if (!breps.Any())
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error,
                        $"Couldn't convert {modelObject.GetType().ToShortString()} to Brep.");
                    // The null placeholder keeps the branch count equal to the object count, so
                    // downstream matching by path still works.
                    breps = new() { null };
                }

                structure.AppendRange(breps, new(iteration, i));
            }

            DA.SetDataTree(_brepParamIndex, structure);
        }
        public override GH_Exposure Exposure => GH_Exposure.hidden;
        protected override Bitmap Icon => Properties.Resources.IconOld;
    }
}
