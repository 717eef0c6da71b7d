/*
 * Turns each incoming Tekla model object into valid Rhino meshes, mirroring the Brep conversion.
 * The meshes of object i are placed under tree path {iteration; i}. When no valid mesh results, an
 * error is raised and the branch holds one null entry instead of being empty. The private flags
 * _recursive and _splitComponents are not assigned in this class, so every call passes false and
 * true.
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
    public class ConvertToMeshComponentOLD : DeconstructModelObjectBaseComponent
    {
        private bool _recursive;
        private int _meshParamIndex;
        private bool _splitComponents = true;
        public ConvertToMeshComponentOLD() : base(ParamInfos.ConvertToMeshComponent)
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
            // Stores the index of the tree output so SolveInstance addresses it directly, after
            // whatever outputs the base registration adds.
            _meshParamIndex = pManager.AddMeshParameter(ParamInfos.SolidMesh.Name, ParamInfos.SolidMesh.NickName,
                ParamInfos.SolidMesh.Description, GH_ParamAccess.tree);
        }
        protected override void SolveInstance(IGH_DataAccess DA, System.Collections.Generic.IList<ModelObject> objects)
        {
            var iteration = DA.Iteration;
            var structure = new GH_Structure<GH_Mesh>();
            for (var i = 0; i < objects.Count; i++)
            {
                var modelObject = objects[i];
                // Only meshes reporting IsValid are kept. An object producing only invalid meshes
                // is treated the same as one producing none.
                var meshes = GeometryTekla2Rhino.GetMeshes(modelObject,
                        _splitComponents, _recursive).Where(m => m.IsValid)
                    .Select(m => new GH_Mesh(m)).ToList();
                if (!meshes.Any())
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error,
                        $"Couldn't convert {modelObject.GetType().ToShortString()} to Mesh.");
                    // A single null keeps one branch per input object.
                    meshes = new() { null };
                }

                structure.AppendRange(meshes, new(iteration, i));
            }

            DA.SetDataTree(_meshParamIndex, structure);
        }
        public override GH_Exposure Exposure => GH_Exposure.hidden;
        protected override Bitmap Icon => Properties.Resources.IconOld;
    }
}
