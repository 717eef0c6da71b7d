// Stand-in for the host SDK: meshes as geometric goo, so that generic geometry inputs take them.
using System;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Types
{
    public partial class GH_Mesh : IGH_GeometricGoo
    {
        public BoundingBox Boundingbox => m_value?.GetBoundingBox(true) ?? BoundingBox.Empty;
        public Guid ReferenceID { get; set; }
        public bool IsReferencedGeometry => ReferenceID != Guid.Empty;
        public IGH_GeometricGoo DuplicateGeometry() => new GH_Mesh(m_value?.DuplicateMesh());
        public BoundingBox GetBoundingBox(Transform xform) => m_value?.GetBoundingBox(xform) ?? BoundingBox.Empty;
        public IGH_GeometricGoo Transform(Transform xform)
        {
            var m = m_value?.DuplicateMesh();
            return m != null && m.Transform(xform) ? new GH_Mesh(m) : null;
        }
    }
}
