/*
 * Abstract base for bolt components that runs synchronously. It reads a main part, optional
 * secondary parts, a plane and optional attribute strings, and turns them into a single
 * BoltArraySolverInput. The secondary-part tree is reshaped according to how many main parts were
 * supplied, so that secondary groups line up with main parts. Attribute strings are parsed first;
 * the first string that fails to parse stops the whole read with a warning.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using AllaTo.Tools;
using AllaTo.Types;
using Tekla.Structures.Model;

namespace AllaTo.Components
{
    public abstract class CreateBoltComponent : CreateModelObjectComponent
    {
        /// <summary>
        /// Async is switched off in the constructor, before any solve, so every solve of these
        /// components runs synchronously.
        /// </summary>
        public CreateBoltComponent() : base(ParamInfos.CreateBoltComponent) 
        {
            // Make this component sync.
            Async = false;
            AsyncEnabled = false;
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // Main part uses item access, while secondary parts use tree access so several groups
            // can be supplied at once. Both are filtered to Part.
            pManager.AddParameter(new TeklaModelObjectParam(ParamInfos.MainPart, GH_ParamAccess.item, typeof(Part)));
            pManager.AddParameter(new TeklaModelObjectParam(ParamInfos.SecondaryPartOrParts, GH_ParamAccess.tree, typeof(Part)));
            pManager[pManager.ParamCount - 1].Optional = true;
            pManager.AddPlaneParameter(ParamInfos.Plane.Name, ParamInfos.Plane.NickName, ParamInfos.Plane.Description, GH_ParamAccess.item);
            pManager.AddTextParameter(ParamInfos.AttributeFile.Name, ParamInfos.AttributeFile.NickName, ParamInfos.AttributeFile.Description, GH_ParamAccess.item);
            pManager[pManager.ParamCount - 1].Optional = true;
            pManager.AddTextParameter(ParamInfos.ComponentAttributes.Name, ParamInfos.ComponentAttributes.NickName, ParamInfos.ComponentAttributes.Description, GH_ParamAccess.item);
            pManager[pManager.ParamCount - 1].Optional = true;

            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaBolt);

            base.RegisterOutputParams(pManager);
        }

        protected override SolverInputs GetSolverInput(IGH_DataAccess DA)
        {
            var solverInputs = new SolverInputs(false, false);

            //Create an empty list for Load Attributes Filenames
            List<string> attributeFiles = new List<string>();
            DA.GetDataList(ParamInfos.AttributeFile.Name, attributeFiles);

            List<string> attributesList = new List<string>();
            List<Attributes> attributes = new List<Attributes>();

            // Bolt attributes
            if (DA.GetDataList(ParamInfos.ComponentAttributes.Name, attributesList))
            {
                // Parsing stops at the first string that throws. The method then returns null
                // instead of the SolverInputs, so the caller gets no inputs object for this solve.
                try
                {
                    foreach (var boltAttributes in attributesList)
                    {
                        attributes.Add(Tools.Attributes.Parse(boltAttributes, false));
                    }
                }
                catch (Exception e)
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Attributes parsing error: " + e.Message);
                    solverInputs.BadInputs = true;
                    return null;
                }
            }

            List<GH_Goo<ModelObject>> mainPartGooCollection = new List<GH_Goo<ModelObject>>();
            DA.GetDataList(ParamInfos.MainPart.Name, mainPartGooCollection);
            DA.GetDataTree(ParamInfos.SecondaryPartOrParts.Name, out GH_Structure<GH_Goo<ModelObject>> secondaryPartGooTree);
            List<Grasshopper.Kernel.Types.GH_Plane> planes = new List<Grasshopper.Kernel.Types.GH_Plane>();
            // A missing plane only marks inputs as empty; the rest of the method still runs.
            if (!DA.GetDataList(ParamInfos.Plane.Name, planes)) solverInputs.EmptyInputs = true;

            // Only goo values that are Part are kept, and any other model objects are dropped
            // here.
            List<Part> mainPart = new List<Part>(mainPartGooCollection.Select(goo => goo.Value).OfType<Part>());
            List<List<Part>> secondaryParts;

            // With one branch and several main parts, each item becomes its own one-item group,
            // pairing item i with main part i. For example, three main parts and a branch [A,B,C]
            // give [[A],[B],[C]].
            if (secondaryPartGooTree.Branches.Count == 1 && mainPart.Count > 1)
            {
                secondaryParts = secondaryPartGooTree.Branches[0].Select(o => new List<Part>{o.Value as Part}).ToList();
            }
            else
            {
                // Otherwise each branch becomes one group of Part values. For example, one main
                // part with branch [A,B] gives [[A,B]].
                secondaryParts = secondaryPartGooTree.Branches.Select(b => b.Select(o => o.Value).OfType<Part>().ToList()).ToList();
            }

            // Rhino planes are converted to Tekla planes before they go into the solver input.
            var teklaPlanes = GeometryRhino2Tekla.GetPlanes(planes);
            var condition = new BoltArraySolverInput()
            {
                MainObjects = mainPart,
                SecondaryObjects = secondaryParts,
                Planes = teklaPlanes
            };

            solverInputs.Add(condition);

            return solverInputs;
        }

        public override GH_Exposure Exposure => GH_Exposure.secondary;

        protected override System.Drawing.Bitmap Icon => Properties.Resources.Bolt;
    }
}
