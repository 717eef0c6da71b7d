/*
 * Splits Tekla assemblies into name, type, main part, secondaries and all parts. Name, type and
 * main part are flat lists with one entry per surviving assembly. Secondaries and parts are trees
 * with one branch per assembly, so each assembly's members stay grouped. Null inputs raise a
 * warning and are dropped before any assembly is queried.
 */
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using AllaTo.Types;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Rhino.Display;
using Tekla.Structures.Model;
using AllaTo.Tools;

namespace AllaTo.Components
{
    public class DeconstructAssemblyComponent : DeconstructModelObjectBaseComponent
    {
        /// <summary>
        /// Output indexes are recorded when the outputs are registered, because the tree outputs
        /// are later set by index rather than by name.
        /// </summary>
        int _secondariesOutputParamIndex;
        int _allPartsOutputParamIndex;
        public DeconstructAssemblyComponent() : base(ParamInfos.DeconstructAssemblyComponent)
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            RegisterModelObjectInputParam(pManager, ParamInfos.TeklaAssembly, typeof(Assembly));
            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddTextParameter(ParamInfos.AssemblyName.Name, ParamInfos.AssemblyName.NickName, ParamInfos.AssemblyName.Description, GH_ParamAccess.list);
            pManager.AddTextParameter(ParamInfos.AssemblyType.Name, ParamInfos.AssemblyType.NickName, ParamInfos.AssemblyType.Description, GH_ParamAccess.list);
            pManager.AddParameter(new TeklaModelObjectParam(ParamInfos.AssemblyMainPartOutput, GH_ParamAccess.list));
            _secondariesOutputParamIndex = pManager.AddParameter( new TeklaModelObjectParam(ParamInfos.AssemblySecondariesOutput, GH_ParamAccess.tree));
            _allPartsOutputParamIndex = pManager.AddParameter( new TeklaModelObjectParam(ParamInfos.AssemblyAllPartsOutput, GH_ParamAccess.tree));
            base.RegisterOutputParams(pManager);
        }

        /// <summary>
        /// Reads every user-defined property of the object into a hashtable and converts it with
        /// Attributes.Parse.
        /// </summary>
        Attributes GetUDAs(ModelObject obj)
        {
            var hashtable = new Hashtable();
            obj.GetAllUserProperties(ref hashtable);
            return Tools.Attributes.Parse(hashtable);
        }
        protected override void SolveInstance(IGH_DataAccess DA, IList<ModelObject> objects)
        {
            var iteration = DA.Iteration;
            var asms = objects.Cast<Assembly>().ToList();
            // A null entry or one with an invalid identifier triggers the warning. Only the null
            // entries are removed, so after filtering the outputs can be shorter than the input
            // list.
            if(asms.Any(a => a == null || !a.Identifier.IsValid()))
            {
                var msg = "One of the input assemblies is missing or invalid.";
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, msg);
                asms = asms.Where(a => a != null).ToList();     // Other option is to break
            }
            // These Select queries are lazy and are evaluated when SetDataList enumerates them
            // below.
            var names = asms.Select(a => a.Name);
            var types = asms.Select(a => a.GetAssemblyType().ToString());
            var mainPart = asms.Select(a => a.GetMainPart());
            var secondaries = new GH_Structure<TeklaModelObjectGoo>();
            var parts = new GH_Structure<TeklaModelObjectGoo>();
            for (int i = 0; i < asms.Count; i++)
            {
                var asm = asms[i];
                // Sub-assemblies come first in each branch, followed by the secondary parts.
                var _secondaries = asm.GetSubAssemblies().ToArray().Concat(asm.GetSecondaries().ToArray()).ToList();

                IList<ModelObject> _parts = AssemblyHelper.GetAssemblyParts(asm);
                // The path {iteration, i} keeps each assembly in its own branch and keeps branches
                // from different solver iterations apart.
                secondaries.AppendRange(_secondaries.Select(s => new TeklaModelObjectGoo((ModelObject)s)), new GH_Path(iteration, i));
                parts.AppendRange(_parts.Select(p => new TeklaModelObjectGoo(p)), new GH_Path(iteration, i));
            }
            DA.SetDataList(ParamInfos.AssemblyName.Name, names);
            DA.SetDataList(ParamInfos.AssemblyType.Name, types);
            DA.SetDataList(ParamInfos.AssemblyMainPartOutput.Name, mainPart);
            DA.SetDataTree(_secondariesOutputParamIndex, secondaries);
            DA.SetDataTree(_allPartsOutputParamIndex, parts);
        }

        protected override System.Drawing.Bitmap Icon
        {
            get { return AllaTo.Properties.Resources.DeconstructAssembly; }
        }
    }
}
