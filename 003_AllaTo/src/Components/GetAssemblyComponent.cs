/*
 * Finds the assembly that contains each input model object, optionally moving up or down the
 * assembly hierarchy. Each object is paired by index with an integer level from a list that
 * defaults to 0. Level 0 gives the object's own assembly, and a positive level climbs that many
 * parents. A negative level counts down from the topmost parent. Any level that runs past the
 * chain yields null.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using AllaTo.Tools;
using AllaTo.Types;
using Tekla.Structures.Model;


namespace AllaTo.Components
{
    public class GetAssemblyComponent : DeconstructModelObjectBaseComponent
    {
        public GetAssemblyComponent() : base(ParamInfos.GetAssemblyComponent)
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            RegisterModelObjectInputParam(pManager, ParamInfos.TeklaModelObject);
            pManager.AddIntegerParameter(ParamInfos.AssemblyLevel.Name, ParamInfos.AssemblyLevel.NickName, ParamInfos.AssemblyLevel.Description, GH_ParamAccess.list, 0);
            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddParameter(new TeklaModelObjectParam(ParamInfos.TeklaAssembly, GH_ParamAccess.list));
        }

        protected override void SolveInstance(IGH_DataAccess DA, IList<ModelObject> objects)
        {
            var assemblies = new List<Assembly>();

            var levels = new List<GH_Integer>();
            // A missing or empty level list becomes a single 0, so every object gets its own
            // assembly.
            if(!DA.GetDataList(ParamInfos.AssemblyLevel.Name, levels) || !levels.Any())
            {
                levels.Add(new GH_Integer(0));
            }
            var levelVals = levels.Select((GH_Integer l) => l.Value);
            for (int i = 0; i < objects.Count; i++)
            {
                ModelObject partRef = objects[i];
                int level = MoreLINQ.ElementAtOrLast(levelVals, i);

                Assembly asm = AssemblyHelper.GetAssembly(partRef);
                if (level > 0)
                {
                    // Each step moves to the parent assembly. For example, level 2 gives the
                    // parent of the parent, and reaching the top early leaves asm null.
                    for (; level > 0 && asm != null; asm = asm.GetAssembly(), level--) ;
                }
                if(level < 0)
                {
                    var parents = new List<Assembly>();
                    // Collects the chain from the object's own assembly up to the top: for A
                    // inside B inside C, parents is [A, B, C].
                    for (; asm != null; asm = asm.GetAssembly())
                    {
                        parents.Add(asm);
                    }
                    level = Math.Abs(level);
                    if(level <= parents.Count)
                    {
                        // With [A, B, C], −1 gives C, −2 gives B and −3 gives A; −4 is out of
                        // range and gives null.
                        asm = parents[parents.Count - level];
                    } else
                    {
                        asm = null;
                    }
                }
                assemblies.Add(asm);
            }
            DA.SetDataList(ParamInfos.TeklaAssembly.Name, assemblies);
        }

        public override GH_Exposure Exposure { get => GH_Exposure.tertiary; }

        protected override System.Drawing.Bitmap Icon
        {
            get { return AllaTo.Properties.Resources.IconGetAssembly; }
        }
    }
}
