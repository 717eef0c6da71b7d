// Stand-in for the host SDK: curves as goo, their parameter and its registration.
using System;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Types
{
    public partial class GH_Curve : GH_Goo<Curve>
    {
        public GH_Curve() { }
        public GH_Curve(Curve c) : base(c) { }
        public override bool IsValid => m_value != null;
        public override string TypeName => "Curve";
        public override string TypeDescription => "A curve";
        public override IGH_Goo Duplicate() => new GH_Curve(m_value);
        public override string ToString() => m_value == null ? "Null Curve" : $"Curve from {m_value.PointAtStart} to {m_value.PointAtEnd}";
        public override bool CastFrom(object source)
        {
            if (source is Polyline pl) { m_value = new PolylineCurve(pl); return true; }
            return base.CastFrom(source);
        }
    }
}

namespace Grasshopper.Kernel.Parameters
{
    public partial class Param_Curve : GH_PersistentParam<GH_Curve>
    {
        public Param_Curve() : base("Curve", "Crv", "Contains a collection of generic curves", "Params", "Geometry") { }
        public override Guid ComponentGuid => new Guid("d5967b9f-e8ee-436b-a8ad-29fdcecf32d5");
    }
}

namespace Grasshopper.Kernel
{
    public abstract partial class GH_Component
    {
        public abstract partial class GH_ParamManager
        {
            public int AddCurveParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Curve(), name, nickname, description, access, new object[0]);
        }
    }
}
