/*
 * Shared base for the Grasshopper components: copies name and category fields from an instance
 * description and resolves each concrete type's GUID.
 */
using System;

using Grasshopper.Kernel;

using AllaTo.Tools;

namespace AllaTo.Components
{
    public abstract class ComponentBase : GH_Component
    {
        protected ComponentBase(GH_InstanceDescription info) : base(info.Name, info.NickName, info.Description, info.Category, info.SubCategory)
        {
        }

        public override Guid ComponentGuid => VersionSpecificConstants.GetGuid(GetType());
    }
}
