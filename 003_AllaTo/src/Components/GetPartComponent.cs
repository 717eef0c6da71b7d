/*
 * Abstract base that adds a profile text output after the inherited outputs. It offers
 * SolvePartAttributes, which casts the retrieved objects to Part and writes their profile strings,
 * in input order.
 */
using System.Collections.Generic;
using System.Linq;
using Grasshopper.Kernel;
using ParamInfos = AllaTo.Tools.ParamInfos;
using Tekla.Structures.Model;

namespace AllaTo.Components
{
    public abstract class GetPartComponent : DeconstructModelObjectBaseComponent
    {
        public GetPartComponent(GH_InstanceDescription info) : base(info) { }

        protected override void RegisterInputParams(Grasshopper.Kernel.GH_Component.GH_InputParamManager pManager)
        {
            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(Grasshopper.Kernel.GH_Component.GH_OutputParamManager pManager)
        {
            base.RegisterOutputParams(pManager);
            pManager.AddTextParameter(ParamInfos.Profile.Name, ParamInfos.Profile.NickName, ParamInfos.Profile.Description, GH_ParamAccess.list);
        }

        /// <summary>
        /// Subclasses call this from their solve step after setting their own outputs. The cast and
        /// Select run lazily when SetDataList enumerates them.
        /// </summary>
        protected void SolvePartAttributes(IGH_DataAccess DA, IList<ModelObject> objects)
        {
            var parts = objects.Cast<global::Tekla.Structures.Model.Part>();
            var profiles = parts.Select(p => p.Profile.ProfileString);

            DA.SetDataList(ParamInfos.Profile.Name, profiles);
        }
    }
}
