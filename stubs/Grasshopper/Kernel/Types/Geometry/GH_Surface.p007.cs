// Stand-in for the host SDK: surfaces as goo (a one-face Brep), their parameter and its registration.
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
        public GH_Surface(Surface surface) : base(Brep.CreateFromSurface(surface)) { }
        public BrepFace Face => m_value?.Faces[0];
        public bool IsPointOnFace(double u, double v) => Face != null && Face.IsPointOnFace(u, v) != PointFaceRelation.Exterior;
        public override bool IsValid => m_value != null && m_value.IsValid;
        public override string TypeName => "Surface";
        public override string TypeDescription => "Contains a collection of generic surfaces";
        public override string ToString() => m_value == null ? "Null Surface" : (m_value.IsSurface ? "Untrimmed" : "Trimmed") + " Surface";
        public override BoundingBox Boundingbox => m_value?.GetBoundingBox(true) ?? BoundingBox.Empty;
        public override IGH_GeometricGoo DuplicateGeometry() => new GH_Surface((Brep)m_value?.Duplicate());
        public override BoundingBox GetBoundingBox(Transform xform) => m_value?.GetBoundingBox(xform) ?? BoundingBox.Empty;
        public override IGH_GeometricGoo Transform(Transform xform)
        {
            var b = (Brep)m_value?.Duplicate();
            return b != null && b.Transform(xform) ? new GH_Surface(b) : null;
        }
        /// <summary>Surfaces, one-face Breps, and rectangles (typed as a rectangle's text) as plane surfaces.</summary>
        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo && !(source is GH_Surface)) source = goo.ScriptVariable();
            var rect = new GH_Rectangle();
            if (source is string && rect.CastFrom(source)) source = rect.Value;
            switch (source)
            {
                case GH_Surface g: m_value = g.Value; return true;
                case Brep b when b.Faces.Count == 1: m_value = b; return true;
                case Surface s: m_value = Brep.CreateFromSurface(s); return m_value != null;
                case Rectangle3d r when r.IsValid: m_value = Brep.CreateFromSurface(new PlaneSurface(r.Plane, r.X, r.Y)); return m_value != null;
            }
            return false;
        }
    }
}

namespace Grasshopper.Kernel.Parameters
{
    public partial class Param_Surface : GH_PersistentGeometryParam<GH_Surface>
    {
        public Param_Surface() : base("Surface", "Srf", "Contains a collection of generic surfaces", "Params", "Geometry") { }
        public override Guid ComponentGuid => new Guid("deaf8653-5528-4286-807c-3de8b8dad781");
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
        }
    }
}
