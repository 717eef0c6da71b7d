// Stand-in for the host SDK: boxes as goo, their parameter and its registration.
using System;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Types
{
    public partial class GH_Box : GH_Goo<Box>
    {
        public GH_Box() { }
        public GH_Box(Box b) : base(b) { }
        public override bool IsValid => m_value.IsValid;
        public override string TypeName => "Box";
        public override string TypeDescription => "A box";
        public override IGH_Goo Duplicate() => new GH_Box(m_value);
        public override string ToString() => $"Box {m_value.BoundingBox}";
        /// <summary>Text: two opposite corners "x0,y0,z0,x1,y1,z1" of a world-aligned box.</summary>
        public override bool CastFrom(object source)
        {
            var n = source is GH_String s ? GH_Format.ParseNumbers(s.Value) : source is string t ? GH_Format.ParseNumbers(t) : null;
            if (n == null || n.Length != 6) return base.CastFrom(source);
            m_value = new Box(new BoundingBox(new[] { new Point3d(n[0], n[1], n[2]), new Point3d(n[3], n[4], n[5]) }));
            return true;
        }
    }
}

namespace Grasshopper.Kernel.Parameters
{
    public partial class Param_Box : GH_PersistentParam<GH_Box>
    {
        public Param_Box() : base("Box", "Box", "Contains a collection of boxes", "Params", "Geometry") { }
        public override Guid ComponentGuid => new Guid("c9482db6-bea9-448d-98ff-fed6d69a8efc");
    }
}

namespace Grasshopper.Kernel
{
    public abstract partial class GH_Component
    {
        public abstract partial class GH_ParamManager
        {
            public int AddBoxParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Box(), name, nickname, description, access, new object[0]);
        }
    }
}
