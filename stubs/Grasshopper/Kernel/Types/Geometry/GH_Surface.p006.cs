// Stand-in for the host SDK: surfaces as goo (a one-face Brep), the Brep and surface parameters and their registration.
using System;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Types
{
    public partial class GH_Surface : GH_GeometricGoo<Brep>
    {
        public GH_Surface() { }
        public GH_Surface(Brep brep) : base(brep) { }
        public override bool IsValid => m_value != null && m_value.IsValid;
        public override string TypeName => "Surface";
        public override string TypeDescription => "A surface (a Brep of one face)";
        public override string ToString() => m_value == null ? "Null Surface" : "Surface";
        public override BoundingBox Boundingbox => m_value?.GetBoundingBox(true) ?? BoundingBox.Empty;
        public override IGH_GeometricGoo DuplicateGeometry() => new GH_Surface((Brep)m_value?.Duplicate());
        public override BoundingBox GetBoundingBox(Transform xform) => m_value?.GetBoundingBox(xform) ?? BoundingBox.Empty;
        public override IGH_GeometricGoo Transform(Transform xform)
        {
            var b = (Brep)m_value?.Duplicate();
            return b != null && b.Transform(xform) ? new GH_Surface(b) : null;
        }
        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo && !(source is GH_Surface)) source = goo.ScriptVariable();
            switch (source)
            {
                case GH_Surface g: m_value = g.Value; return true;
                case Brep b when b.Faces.Count == 1: m_value = b; return true;
                case Surface s: m_value = Brep.CreateFromSurface(s); return m_value != null;
                case Sphere s: m_value = Brep.CreateFromSurface(s.ToNurbsSurface()); return m_value != null;
            }
            return false;
        }
    }
}

namespace Grasshopper.Kernel.Parameters
{
    public partial class Param_Surface : GH_PersistentParam<GH_Surface>
    {
        public Param_Surface() : base("Surface", "Srf", "Contains a collection of generic surfaces", "Params", "Geometry") { }
        public override Guid ComponentGuid => new Guid("b6f9a1fb-4f06-4078-be1f-1f63f96f9315");
    }

    public partial class Param_Brep : GH_PersistentParam<GH_Brep>
    {
        public Param_Brep() : base("Brep", "Brep", "Contains a collection of Breps", "Params", "Geometry") { }
        public override Guid ComponentGuid => new Guid("2edbe0ae-e410-44e1-abc9-77cb1311ed9a");
    }
}

namespace Grasshopper.Kernel
{
    public abstract partial class GH_Component
    {
        public abstract partial class GH_ParamManager
        {
            public int AddSurfaceParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Surface(), name, nickname, description, access, new object[0]);
            public int AddBrepParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Brep(), name, nickname, description, access, new object[0]);
        }
    }
}
