/*
 * Builds the solver input for creating Tekla assemblies or cast units from Grasshopper inputs. A
 * shared base component registers the object and attribute inputs and gathers the main parts and
 * per-branch secondary object groups into one AssemblySolverInput. It then attaches a list of
 * AssemblyAttributes built from the name, numbering prefix, start number and UDA text. The derived
 * components differ only in the assembly type their constructors store in _assemblyTargetType, the
 * output parameter they register first, and their icon. If the UDA text fails to parse, the
 * attributes stay null, and GetSolverInput reports that as bad input.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using AllaTo.Tools;
using AllaTo.Types;
using TAssembly = Tekla.Structures.Model.Assembly;
using TModel = Tekla.Structures.Model;

namespace AllaTo.Components
{
    public class CreateAssemblyBaseComponent : CreateModelObjectComponent
    {
        #region Fields

        /// <summary>
        /// Assembly type passed to the solver. The base constructor never sets it, so each derived
        /// constructor must assign it before GetSolverInput copies it into the solver input.
        /// </summary>
        protected TAssembly.AssemblyTypeEnum _assemblyTargetType;

        #endregion

        #region Constructor

        public CreateAssemblyBaseComponent(GH_InstanceDescription info)
            : base(info)
        { }

        #endregion

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            // Secondary objects are read as a tree so that each branch becomes one object group in
            // GetSolverInput.
            pManager.AddParameter(new TeklaModelObjectParam(ParamInfos.AssemblyObjects, GH_ParamAccess.tree, typeof(TModel.IAssemblable), typeof(TModel.Assembly)));
            pManager[pManager.ParamCount - 1].Optional = true;
            
            pManager.AddParameter(new TeklaModelObjectParam(ParamInfos.AssemblyMainPart, GH_ParamAccess.item, typeof(TModel.IAssemblable), typeof(TModel.Assembly)));
            pManager[pManager.ParamCount - 1].Optional = true;

            pManager.AddTextParameter(ParamInfos.Name.Name, ParamInfos.Name.NickName, ParamInfos.Name.Description, GH_ParamAccess.item);
            pManager[pManager.ParamCount - 1].Optional = true;

            pManager.AddTextParameter(ParamInfos.AssemblyNumberPrefixShort.Name, ParamInfos.AssemblyNumberPrefixShort.NickName,
                ParamInfos.AssemblyNumberPrefixShort.Description, GH_ParamAccess.item);
            pManager[pManager.ParamCount - 1].Optional = true;

            pManager.AddIntegerParameter(ParamInfos.AssemblyNumberStartNumberShort.Name, ParamInfos.AssemblyNumberStartNumberShort.NickName,
                ParamInfos.AssemblyNumberStartNumberShort.Description, GH_ParamAccess.item);
            pManager[pManager.ParamCount - 1].Optional = true;

            pManager.AddTextParameter(ParamInfos.UDAInput.Name, ParamInfos.UDAInput.NickName, ParamInfos.UDAInput.Description, GH_ParamAccess.item);
            pManager[pManager.ParamCount - 1].Optional = true;

            // This component's own inputs are registered before the base ones, so ParamCount - 1
            // above always refers to the parameter just added.
            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            base.RegisterOutputParams(pManager);
        }

        protected override SolverInputs GetSolverInput(IGH_DataAccess DA)
        {
            SolverInputs input = new SolverInputs(false, false);

            #region Input retrieval
            GH_Structure<GH_Goo<TModel.ModelObject>> assemblyObjectsInput = new GH_Structure<GH_Goo<TModel.ModelObject>>();
            // Inputs are looked up by parameter name, so these names must match the ones used in
            // RegisterInputParams.
            DA.GetDataTree(ParamInfos.AssemblyObjects.Name, out assemblyObjectsInput);
            List<GH_Goo<TModel.ModelObject>> mainPartInput = new List<GH_Goo<TModel.ModelObject>>();
            DA.GetDataList(ParamInfos.AssemblyMainPart.Name, mainPartInput);
            // The input is flagged empty only when both object inputs are empty; either one alone
            // is enough to continue.
            if (assemblyObjectsInput.DataCount == 0 && !mainPartInput.Any())
            {
                input.EmptyInputs = true;
            }

            List<TModel.ModelObject> mainParts;
            if (assemblyObjectsInput.Any())
            {
                _outputStructure = null;
            }
            else
            {
                _outputStructure = null;
            }

            mainParts = mainPartInput.Select(o => o.Value).ToList();
            // Each tree branch becomes one list, in branch order; for example, branches holding 3
            // and 2 objects give two groups of 3 and 2.
            List<List<TModel.ModelObject>> secondaryObjects = assemblyObjectsInput.Branches.Select(b => b.Select(o => o.Value).ToList()).ToList();

            AssemblySolverInput solverAssemblyInput = new AssemblySolverInput
            {
                AssemblyComponentGuid = InstanceGuid.ToString(),
                AssemblyTargetType = _assemblyTargetType,
                MainObjects = mainParts,
                SecondaryObjectGroups = secondaryObjects,
                AssemblyAttributes = null
            };
            // Attributes are filled in only after the object lists are set, because
            // SetAssemblyAttributes sizes its list from solverAssemblyInput.Count.
            SetAssemblyAttributes(DA, solverAssemblyInput);

            // A null here means SetAssemblyAttributes returned early on a UDA parse error; the
            // solver input is still added, but it is flagged as bad.
            if (solverAssemblyInput.AssemblyAttributes == null)
            {
                input.BadInputs = true;
            }
            #endregion
            input.Add(solverAssemblyInput);
            return input;
        }

        #region Own methods

        /// <summary>
        /// Builds one AssemblyAttributes entry for each index up to solverInput.Count, taking the
        /// name, numbering prefix, start number and UDAs from parallel input lists. A missing or
        /// empty input falls back to a single default (empty string, 0 or null UDAs), so no list is
        /// empty when it is indexed below. On a UDA parse error the method reports the message and
        /// returns without assigning anything, which leaves AssemblyAttributes null.
        /// </summary>
        private void SetAssemblyAttributes(IGH_DataAccess DA, AssemblySolverInput solverInput)
        {
            List<string> nameInputs = new List<string>();
            if (!DA.GetDataList(ParamInfos.Name.Name, nameInputs) || !nameInputs.Any())
            {
                nameInputs.Add(string.Empty);
            }
            List<string> assNumPrefixInputs = new List<string>();
            if (!DA.GetDataList(ParamInfos.AssemblyNumberPrefixShort.Name, assNumPrefixInputs) || !assNumPrefixInputs.Any())
            {
                assNumPrefixInputs.Add(string.Empty);
            }
            List<int> assNumStartInputs = new List<int>();
            if (!DA.GetDataList(ParamInfos.AssemblyNumberStartNumberShort.Name, assNumStartInputs) || !assNumStartInputs.Any())
            {
                assNumStartInputs.Add(0);
            }
            List<string> udaInputString = new List<string>();
            List<Attributes> userAttributesCollection = new List<Attributes>();
            if (!DA.GetDataList(ParamInfos.UDAInput.Name, udaInputString) || !udaInputString.Any())
            {
                userAttributesCollection.Add(null);
            }
            else
            {
                try
                {
                    // Every UDA string must parse; a single exception abandons the whole list.
                    userAttributesCollection = udaInputString
                        .Select(u => Tools.Attributes.Parse(u, true))
                        .ToList();
                }
                catch (Exception e)
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "UDA parsing error: " + e.Message);
                    return;
                }
            }

            List<AssemblyAttributes> assemblyAttributes = new List<AssemblyAttributes>();
            for (int i = 0; i < solverInput.Count; i++)
            {
                assemblyAttributes.Add(new AssemblyAttributes
                {
                    Name = nameInputs.ElementAtOrLast(i),
                    AssemblyNumber = new TModel.NumberingSeries(assNumPrefixInputs.ElementAtOrLast(i),
                        assNumStartInputs.ElementAtOrLast(i)),
                    UDAs = userAttributesCollection.ElementAtOrLast(i)
                });
            }
            solverInput.AssemblyAttributes = assemblyAttributes;
        }
        #endregion
    }

    public class CreateAssemblyComponent : CreateAssemblyBaseComponent
    { 
        #region Constructor

        public CreateAssemblyComponent()
            : base(ParamInfos.CreateAssemblyComponent)
        {
            // This component asks the solver for a regular assembly.
            _assemblyTargetType = TAssembly.AssemblyTypeEnum.ASSEMBLY;
        }
        #endregion

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            // The component's own output is registered before the base outputs, so it comes first.
            RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaAssembly);

            base.RegisterOutputParams(pManager);
        }

        public override GH_Exposure Exposure { get { return GH_Exposure.secondary; } }
        protected override Bitmap Icon { get { return Properties.Resources.Assembly; } }
    }

    public class CreateCastUnitComponent : CreateAssemblyBaseComponent
    {
        #region Constructor

        public CreateCastUnitComponent()
            : base(ParamInfos.CreateCastUnitComponent)
        {
            // Same as the assembly component, but it requests a cast unit instead.
            _assemblyTargetType = TAssembly.AssemblyTypeEnum.CAST_UNIT;
        }
        #endregion

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaCastUnit);

            base.RegisterOutputParams(pManager);
        }

        public override GH_Exposure Exposure { get { return GH_Exposure.secondary; } }
        protected override Bitmap Icon { get { return Properties.Resources.CastUnit; } }
    }
}
