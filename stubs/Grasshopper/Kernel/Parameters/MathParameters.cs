// Stand-in for the host SDK's parameters of the math types (time, 2D domain, path, culture,
// complex number) and the param-manager calls that add them.
using System;
using System.Globalization;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;

namespace Grasshopper.Kernel.Parameters
{
    public partial class Param_Time : GH_PersistentParam<GH_Time>
    {
        public Param_Time() : base("Time", "Time", "Contains a collection of times", "Params", "Primitive") { }
        public override Guid ComponentGuid => new Guid("4d545cd7-c6f5-4e1b-bb68-46eef8b6cf38");
    }

    public partial class Param_Interval2D : GH_PersistentParam<GH_Interval2D>
    {
        public Param_Interval2D() : base("Domain²", "Dom²", "Contains a collection of two-dimensional domains", "Params", "Primitive") { }
        public override Guid ComponentGuid => new Guid("a86e18c8-b4ba-4cd1-8f2d-7fa8b67bd267");
    }

    public partial class Param_Complex : GH_PersistentParam<GH_ComplexNumber>
    {
        public Param_Complex() : base("Complex", "C", "Contains a collection of complex numbers", "Params", "Primitive") { }
        public override Guid ComponentGuid => new Guid("a2af720b-e39a-4fd3-8f9b-34d083303cb1");
    }
}

namespace Grasshopper.Kernel
{
    public abstract partial class GH_Component
    {
        public abstract partial class GH_ParamManager
        {
            public int AddTimeParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Time(), name, nickname, description, access, new object[0]);
            public int AddTimeParameter(string name, string nickname, string description, GH_ParamAccess access, DateTime @default) =>
                Add(new Param_Time(), name, nickname, description, access, new object[] { @default });
            public int AddInterval2DParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Interval2D(), name, nickname, description, access, new object[0]);
            public int AddInterval2DParameter(string name, string nickname, string description, GH_ParamAccess access, UVInterval @default) =>
                Add(new Param_Interval2D(), name, nickname, description, access, new object[] { @default });
            public int AddComplexNumberParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Complex(), name, nickname, description, access, new object[0]);
            public int AddComplexNumberParameter(string name, string nickname, string description, GH_ParamAccess access, Complex @default) =>
                Add(new Param_Complex(), name, nickname, description, access, new object[] { @default });
        }
    }
}
