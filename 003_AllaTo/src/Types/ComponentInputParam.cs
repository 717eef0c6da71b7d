/*
 * Declares the Grasshopper parameter that holds ComponentInput data. It creates an empty
 * ComponentInputGoo whenever Grasshopper needs a blank item.
 */
using System;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

using Tekla.Structures.Model;

using AllaTo.Types;

namespace AllaTo.Types
{
    public class ComponentInputParam : GH_Param<GH_Goo<ComponentInput>>
    {
        public ComponentInputParam(Grasshopper.Kernel.IGH_InstanceDescription tag)
            : base(tag)
        { }

        public ComponentInputParam(Grasshopper.Kernel.IGH_InstanceDescription tag, Grasshopper.Kernel.GH_ParamAccess access)
            : base(tag, access)
        { }

        protected override GH_Goo<ComponentInput> InstantiateT()
        { return new ComponentInputGoo(); }

        /// <summary>
        /// Identifies this parameter type in saved Grasshopper files, so it must stay unchanged.
        /// </summary>
        public override Guid ComponentGuid
        { get { return new Guid("b4725120-b62a-4188-b6e7-ecd0ed361cd5"); } }

        protected override System.Drawing.Bitmap Icon
        { get { return Properties.Resources.IconComponentInput; } }
    }
}
