/*
 * Converts each incoming Tekla model object into Rhino meshes and outputs them as a tree with one
 * branch per object. GetMeshes receives the _splitComponents and _recursive flags, and only valid
 * meshes are kept. An object that yields no valid mesh raises an error and still gets a branch
 * holding a single null item.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using AllaTo.Properties;
using AllaTo.Tools;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using Tekla.Structures.Model;

namespace AllaTo.Components
{
    public class ConvertToMeshComponent : DeconstructModelObjectBaseComponent
    {
        /// <summary>
        /// Passed to GetMeshes as its second flag, next to _splitComponents.
        /// </summary>
        private bool _recursive;
        private int _meshParamIndex;

        private bool _splitComponents = true;

        public ConvertToMeshComponent() : base(ParamInfos.ConvertToMeshComponent) { }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            RegisterModelObjectInputParam(pManager, ParamInfos.TeklaModelObject, new[] { typeof(ModelObject) });

            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            base.RegisterOutputParams(pManager);
            // The returned index is stored so that SolveInstance can write the mesh tree to this
            // output, which is registered after the base outputs.
            _meshParamIndex = pManager.AddMeshParameter(ParamInfos.SolidMesh.Name, ParamInfos.SolidMesh.NickName, ParamInfos.SolidMesh.Description, GH_ParamAccess.tree);
        }

        protected override void SolveInstance(IGH_DataAccess DA, IList<ModelObject> objects)
        {
            var iteration = DA.Iteration;
            GH_Structure<GH_Mesh> meshTree = new GH_Structure<GH_Mesh>();

            for (int i = 0; i < objects.Count; i++)
            {
                ModelObject obj = objects[i];

                var outputMeshes = obj.GetMeshes(_splitComponents, _recursive)
                                      .Where(m => m.IsValid)
                                      .Select(m => new GH_Mesh(m))
                                      .ToList();
                // Keeping a null item means the object still gets its branch, so branch indices
                // stay in line with the input objects.
                if (!outputMeshes.Any())
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Couldn't convert " + obj.GetType().ToShortString() + " to Mesh.");
                    outputMeshes = new List<GH_Mesh> { null };
                }
                // Each object gets its own path of iteration and object index, so the third object
                // of iteration 2 lands in {2;2} and iterations never share branches.
                meshTree.AppendRange(outputMeshes, new GH_Path(iteration, i));
            }

            DA.SetDataTree(_meshParamIndex, meshTree);
        }

        public override GH_Exposure Exposure => GH_Exposure.quarternary;

        protected override Bitmap Icon => Resources.ModelObjectMesh;
    }
}
