// Stand-in for the host SDK's transform parameter and its registration helper.
using System;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;

namespace Grasshopper.Kernel.Parameters
{
    public partial class Param_Transform : GH_Param<GH_Transform>
    {
        public Param_Transform() : base("Transform", "X", "Contains a collection of transformations", "Params", "Primitive", GH_ParamAccess.item) { }
        public override Guid ComponentGuid => new Guid("b3c5a7f2-2f0a-4a7e-9c57-0d7e2a6f1c43");
    }
}

namespace Grasshopper.Kernel
{
    public abstract partial class GH_Component
    {
        public abstract partial class GH_ParamManager
        {
            public int AddTransformParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Transform(), name, nickname, description, access, new object[0]);
        }
    }
}
