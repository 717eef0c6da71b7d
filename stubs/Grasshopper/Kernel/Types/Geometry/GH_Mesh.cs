// Stand-in for the host SDK's mesh goo: a polygon mesh with its casts and archiving.
using System.Linq;
using GH_IO.Serialization;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Types
{
    public partial class GH_Mesh : GH_GeometricGoo<Mesh>
    {
        public GH_Mesh() { }
        public GH_Mesh(Mesh mesh) : base(mesh) { }
        public GH_Mesh(GH_Mesh other) : base(other.m_value?.DuplicateMesh()) { }
        public override bool IsValid => m_value != null && m_value.IsValid;
        public override string TypeName => "Mesh";
        public override string TypeDescription => "Contains a collection of polygon meshes";
        public override string ToString() => m_value == null ? "Null Mesh" : $"Mesh (V:{m_value.Vertices.Count} F:{m_value.Faces.Count})";
        public override BoundingBox Boundingbox => Freeform.Box(m_value);
        public override IGH_GeometricGoo DuplicateGeometry() => new GH_Mesh(this);
        public override BoundingBox GetBoundingBox(Transform xform) => Freeform.Box(Freeform.Moved(m_value, xform));
        public override IGH_GeometricGoo Transform(Transform xform) => new GH_Mesh(Freeform.Moved(m_value, xform));

        /// <summary>Meshes, and Breps, surfaces and boxes meshed with the coarse settings.</summary>
        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo && !(source is GH_Mesh)) source = goo.ScriptVariable();
            if (source is GH_Mesh g) source = g.m_value;
            if (source is Mesh m) { m_value = m; return true; }
            var brep = Freeform.ToBrep(source is string ? null : source);
            if (brep == null) return false;
            m_value = new Mesh();
            m_value.Append(Mesh.CreateFromBrep(brep, MeshingParameters.Coarse));
            return true;
        }
        /// <summary>
        /// Only vertex positions and the four corner indices of each face are written, so normals,
        /// texture coordinates and vertex colours are lost on a round trip; the SDK's mesh goo
        /// archives the whole mesh.
        /// </summary>
        public override bool Write(GH_IWriter writer)
        {
            if (m_value == null) return true;
            writer.SetString("vertices", ShapeText.Numbers(m_value.Vertices.SelectMany(p => new double[] { p.X, p.Y, p.Z }).ToArray()));
            writer.SetString("faces", ShapeText.Numbers(m_value.Faces.SelectMany(f => new double[] { f.A, f.B, f.C, f.D }).ToArray()));
            return true;
        }
        public override bool Read(GH_IReader reader)
        {
            if (!reader.ItemExists("vertices")) { m_value = null; return true; }
            var v = GH_Format.ParseNumbers(reader.GetString("vertices"));
            var f = GH_Format.ParseNumbers(reader.GetString("faces"));
            m_value = new Mesh();
            for (int i = 0; i + 2 < v.Length; i += 3) m_value.Vertices.Add(v[i], v[i + 1], v[i + 2]);
            for (int i = 0; i + 3 < f.Length; i += 4) m_value.Faces.AddFace((int)f[i], (int)f[i + 1], (int)f[i + 2], (int)f[i + 3]);
            return true;
        }
    }
}
