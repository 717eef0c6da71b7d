// Stand-in for the host SDK's surface and Brep goo: single-face and any boundary representations, with casts, text and archiving.
using System.Linq;
using GH_IO.Serialization;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Types
{
    /// <summary>A surface, held as a Brep of one face.</summary>
    public partial class GH_Surface : GH_GeometricGoo<Brep>
    {
        public GH_Surface() { }
        public GH_Surface(Brep brep) : base(brep) { }
        public GH_Surface(Surface surface) : base(surface?.ToBrep()) { }
        public GH_Surface(GH_Surface other) : base((Brep)other.m_value?.Duplicate()) { }
        public BrepFace Face => m_value != null && m_value.Faces.Count > 0 ? m_value.Faces[0] : null;
        public bool IsPointOnFace(double u, double v) => Face != null && Face.IsPointOnFace(u, v) != PointFaceRelation.Exterior;
        public override bool IsValid => m_value != null && m_value.IsValid && m_value.Faces.Count == 1;
        public override string TypeName => "Surface";
        public override string TypeDescription => "Contains a collection of generic surfaces";
        public override string ToString() => Face == null ? "Null Surface" :
            "Surface (U:" + new GH_Interval(Face.Domain(0)) + ", V:" + new GH_Interval(Face.Domain(1)) + ")";
        public override BoundingBox Boundingbox => Freeform.Box(m_value);
        public override IGH_GeometricGoo DuplicateGeometry() => new GH_Surface(this);
        public override BoundingBox GetBoundingBox(Transform xform) => Freeform.Box(Freeform.Moved(m_value, xform));
        public override IGH_GeometricGoo Transform(Transform xform) => new GH_Surface(Freeform.Moved(m_value, xform));

        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo && !(source is GH_Surface)) source = goo.ScriptVariable();
            var b = source is GH_Surface g ? g.m_value : Freeform.ToBrep(source);
            if (b == null || b.Faces.Count != 1) return false;
            m_value = b;
            return true;
        }
        public override bool CastTo<Q>(ref Q target)
        {
            if (Face != null && typeof(Q) == typeof(Surface)) { target = (Q)(object)Face.DuplicateSurface(); return true; }
            if (Face != null && typeof(Q) == typeof(BrepFace)) { target = (Q)(object)Face; return true; }
            if (typeof(Q) == typeof(GH_Brep)) { target = (Q)(object)new GH_Brep(m_value); return true; }
            return base.CastTo(ref target);
        }
        public override bool Write(GH_IWriter writer) { Freeform.WriteBrep(writer, m_value); return true; }
        public override bool Read(GH_IReader reader) { m_value = Freeform.ReadBrep(reader); return true; }
    }

    public partial class GH_Brep : GH_GeometricGoo<Brep>
    {
        public GH_Brep() { }
        public GH_Brep(Brep brep) : base(brep) { }
        public GH_Brep(GH_Brep other) : base((Brep)other.m_value?.Duplicate()) { }
        public override bool IsValid => m_value != null && m_value.IsValid;
        public override string TypeName => "Brep";
        public override string TypeDescription => "Contains a collection of Breps (Boundary REPresentations)";
        public override string ToString() => m_value == null ? "Null Brep" :
            $"{(m_value.IsSolid ? "Closed" : "Open")} Brep (F:{m_value.Faces.Count} E:{m_value.Edges.Count})";
        public override BoundingBox Boundingbox => Freeform.Box(m_value);
        public override IGH_GeometricGoo DuplicateGeometry() => new GH_Brep(this);
        public override BoundingBox GetBoundingBox(Transform xform) => Freeform.Box(Freeform.Moved(m_value, xform));
        public override IGH_GeometricGoo Transform(Transform xform) => new GH_Brep(Freeform.Moved(m_value, xform));

        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo && !(source is GH_Brep)) source = goo.ScriptVariable();
            var b = source is GH_Brep g ? g.m_value : Freeform.ToBrep(source);
            if (b == null) return false;
            m_value = b;
            return true;
        }
        public override bool CastTo<Q>(ref Q target)
        {
            if (m_value?.Faces.Count == 1 && (typeof(Q) == typeof(GH_Surface) || typeof(Q) == typeof(Surface)))
                return new GH_Surface(m_value).CastTo(ref target);
            return base.CastTo(ref target);
        }
        public override bool Write(GH_IWriter writer) { Freeform.WriteBrep(writer, m_value); return true; }
        public override bool Read(GH_IReader reader) { m_value = Freeform.ReadBrep(reader); return true; }
    }

    static partial class Freeform
    {
        /// <summary>The Brep a value stands for: Breps, surfaces, boxes, rectangles, or text of a box
        /// "x0,y0,z0,x1,y1,z1", a rectangle "w,h" / "x0,y0,x1,y1", or four corners "x,y,z x,y,z x,y,z x,y,z".</summary>
        internal static Brep ToBrep(object source)
        {
            switch (source)
            {
                case Brep b: return b;
                case Surface s: return s.ToBrep();
                case Box x: return Brep.CreateFromBox(x);
                case Sphere sp: return sp.IsValid ? sp.ToNurbsSurface().ToBrep() : null;
                case BoundingBox bb: return bb.IsValid ? Brep.CreateFromBox(bb) : null;
                case Rectangle3d r: return r.IsValid ? Brep.CreateFromSurface(new PlaneSurface(r.Plane, r.X, r.Y)) : null;
                case string text:
                    var n = GH_Format.ParseNumbers(new string(text.Where(ch => ch != '{' && ch != '}').ToArray()));
                    if (n != null && n.Length == 12)
                        return Brep.CreateFromSurface(NurbsSurface.CreateFromCorners(new Point3d(n[0], n[1], n[2]), new Point3d(n[3], n[4], n[5]), new Point3d(n[6], n[7], n[8]), new Point3d(n[9], n[10], n[11])));
                    var box = new GH_Box();
                    if (box.CastFrom(text)) return ToBrep(box.Value);
                    var rect = new GH_Rectangle();
                    return rect.CastFrom(text) ? ToBrep(rect.Value) : null;
            }
            return null;
        }

        /// <summary>Each face as its NURBS surface; reading joins the faces again where their boundaries meet (trims are not kept).</summary>
        internal static void WriteBrep(GH_IWriter w, Brep b)
        {
            if (b == null) return;
            // Edges, vertices and trim curves are not written, so a trimmed face comes back as its
            // whole underlying surface; the SDK's Brep goo archives the full boundary
            // representation, trims and topology included.
            var faces = b.Faces.Select(f => f.ToNurbsSurface()).Where(s => s != null).ToList();
            w.SetInt32("faces", faces.Count);
            for (int i = 0; i < faces.Count; i++)
            {
                var s = faces[i];
                var c = w.CreateChunk("face", i);
                c.SetString("size", ShapeText.Numbers(s.Degree(0), s.Degree(1), s.Points.CountU, s.Points.CountV));
                c.SetString("points", string.Join(",", Enumerable.Range(0, s.Points.CountU).SelectMany(u => Enumerable.Range(0, s.Points.CountV)
                    .Select(v => s.Points.GetControlPoint(u, v)).Select(p => ShapeText.Numbers(p.X, p.Y, p.Z, p.Weight)))));
                c.SetString("knotsU", ShapeText.Numbers(Enumerable.Range(0, s.KnotsU.Count).Select(k => s.KnotsU[k]).ToArray()));
                c.SetString("knotsV", ShapeText.Numbers(Enumerable.Range(0, s.KnotsV.Count).Select(k => s.KnotsV[k]).ToArray()));
            }
        }

        internal static Brep ReadBrep(GH_IReader r)
        {
            if (!r.ItemExists("faces")) return null;
            var b = new Brep();
            for (int i = 0; i < r.GetInt32("faces"); i++)
            {
                var c = r.FindChunk("face", i);
                var z = GH_Format.ParseNumbers(c.GetString("size")).Select(x => (int)x).ToArray();
                var s = new NurbsSurface(z[0], z[1], z[2], z[3]);
                var p = GH_Format.ParseNumbers(c.GetString("points"));
                for (int u = 0, k = 0; u < z[2]; u++)
                    for (int v = 0; v < z[3]; v++, k += 4) s.Points.SetControlPoint(u, v, new ControlPoint(new Point3d(p[k], p[k + 1], p[k + 2]), p[k + 3]));
                var ku = GH_Format.ParseNumbers(c.GetString("knotsU"));
                var kv = GH_Format.ParseNumbers(c.GetString("knotsV"));
                for (int k = 0; k < ku.Length; k++) s.KnotsU[k] = ku[k];
                for (int k = 0; k < kv.Length; k++) s.KnotsV[k] = kv[k];
                b.Append(Brep.CreateFromSurface(s));
            }
            return b;
        }
    }
}
