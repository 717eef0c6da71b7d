// Stand-in for the host SDK: the Brep parameter, and adding one to a component's outputs.
using System;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;

namespace Grasshopper.Kernel.Parameters
{
    public partial class Param_Brep : GH_PersistentGeometryParam<GH_Brep>
    {
        public Param_Brep() : base("Brep", "Brep", "Contains a collection of Breps", "Params", "Geometry") { }
        public override Guid ComponentGuid => new Guid("5a5558f8-07bf-4e2a-82cd-32ccbd4598b0");
    }
}

namespace Grasshopper.Kernel
{
    public abstract partial class GH_Component
    {
        public abstract partial class GH_ParamManager
        {
            public int AddBrepParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Brep(), name, nickname, description, access, new object[0]);
        }
    }
}
