// Stand-in for the host SDK's geometric data types: goo that can be measured, transformed and previewed.
using System;
using System.Linq;
using GH_IO.Serialization;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Types
{
    public partial interface IGH_GeometricGoo : IGH_Goo
    {
        BoundingBox Boundingbox { get; }
        Guid ReferenceID { get; set; }
        bool IsReferencedGeometry { get; }
        IGH_GeometricGoo DuplicateGeometry();
        BoundingBox GetBoundingBox(Transform xform);
        IGH_GeometricGoo Transform(Transform xform);
    }

    public abstract partial class GH_GeometricGoo<T> : GH_Goo<T>, IGH_GeometricGoo
    {
        protected GH_GeometricGoo() { }
        protected GH_GeometricGoo(T internal_data) : base(internal_data) { }

        public abstract BoundingBox Boundingbox { get; }
        /// <summary>
        /// In this stub the id is only stored, and nothing uses it to load the object's geometry
        /// from the Rhino document, unlike Grasshopper, whose referenced goo loads its geometry
        /// from the document by this id.
        /// </summary>
        public virtual Guid ReferenceID { get; set; }
        public virtual bool IsReferencedGeometry => ReferenceID != Guid.Empty;
        public abstract IGH_GeometricGoo DuplicateGeometry();
        public abstract BoundingBox GetBoundingBox(Transform xform);
        public abstract IGH_GeometricGoo Transform(Transform xform);
        public override IGH_Goo Duplicate() => DuplicateGeometry();
    }

    static class GooText
    {
        internal static string Xyz(double x, double y, double z) =>
            "{" + GH_Format.FormatDouble(x) + ", " + GH_Format.FormatDouble(y) + ", " + GH_Format.FormatDouble(z) + "}";

        internal static bool TryXyz(object source, out double[] xyz)
        {
            xyz = source is string s ? GH_Format.ParseNumbers(s) : null;
            if (xyz == null || xyz.Length < 2 || xyz.Length > 3) return false;
            if (xyz.Length == 2) xyz = new[] { xyz[0], xyz[1], 0.0 };
            return true;
        }
    }

    public partial class GH_Point : GH_GeometricGoo<Point3d>
    {
        public GH_Point() { m_value = Point3d.Origin; }
        public GH_Point(Point3d p) : base(p) { }
        public GH_Point(GH_Point other) : base(other.m_value) { }
        public override bool IsValid => m_value.IsValid;
        public override string TypeName => "Point";
        public override string TypeDescription => "A 3D point";
        public override string ToString() => GooText.Xyz(m_value.X, m_value.Y, m_value.Z);
        public override BoundingBox Boundingbox => new BoundingBox(m_value, m_value);
        public override IGH_GeometricGoo DuplicateGeometry() => new GH_Point(m_value);
        public override BoundingBox GetBoundingBox(Transform xform) { var p = m_value; p.Transform(xform); return new BoundingBox(p, p); }
        public override IGH_GeometricGoo Transform(Transform xform) { var p = m_value; p.Transform(xform); return new GH_Point(p); }
        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo && !(source is GH_Point)) source = goo.ScriptVariable();
            switch (source)
            {
                case GH_Point g: m_value = g.Value; return true;
                case Point3d p: m_value = p; return true;
                case Vector3d v: m_value = new Point3d(v); return true;
                case Point3f f: m_value = new Point3d(f.X, f.Y, f.Z); return true;
                case Plane pl: m_value = pl.Origin; return true;
            }
            if (!GooText.TryXyz(source, out var c)) return false;
            m_value = new Point3d(c[0], c[1], c[2]);
            return true;
        }
        public override bool CastTo<Q>(ref Q target)
        {
            if (typeof(Q) == typeof(Vector3d)) { target = (Q)(object)new Vector3d(m_value); return true; }
            if (typeof(Q) == typeof(GH_Vector)) { target = (Q)(object)new GH_Vector(new Vector3d(m_value)); return true; }
            return base.CastTo(ref target);
        }
        public override bool Write(GH_IWriter writer) { writer.SetString("xyz", ToString()); return true; }
        public override bool Read(GH_IReader reader) => CastFrom(reader.GetString("xyz"));
    }

    public partial class GH_Vector : GH_GeometricGoo<Vector3d>
    {
        public GH_Vector() { m_value = Vector3d.Zero; }
        public GH_Vector(Vector3d v) : base(v) { }
        public GH_Vector(GH_Vector other) : base(other.m_value) { }
        public override bool IsValid => m_value.IsValid;
        public override string TypeName => "Vector";
        public override string TypeDescription => "A 3D vector";
        public override string ToString() => GooText.Xyz(m_value.X, m_value.Y, m_value.Z);
        public override BoundingBox Boundingbox => new BoundingBox(Point3d.Origin, new Point3d(m_value));
        public override IGH_GeometricGoo DuplicateGeometry() => new GH_Vector(m_value);
        public override BoundingBox GetBoundingBox(Transform xform) { var v = m_value; v.Transform(xform); return new BoundingBox(Point3d.Origin, new Point3d(v)); }
        public override IGH_GeometricGoo Transform(Transform xform) { var v = m_value; v.Transform(xform); return new GH_Vector(v); }
        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo && !(source is GH_Vector)) source = goo.ScriptVariable();
            switch (source)
            {
                case GH_Vector g: m_value = g.Value; return true;
                case Vector3d v: m_value = v; return true;
                case Point3d p: m_value = new Vector3d(p); return true;
                case Line l: m_value = l.Direction; return true;
            }
            if (!GooText.TryXyz(source, out var c)) return false;
            m_value = new Vector3d(c[0], c[1], c[2]);
            return true;
        }
        public override bool CastTo<Q>(ref Q target)
        {
            if (typeof(Q) == typeof(Point3d)) { target = (Q)(object)new Point3d(m_value); return true; }
            return base.CastTo(ref target);
        }
        public override bool Write(GH_IWriter writer) { writer.SetString("xyz", ToString()); return true; }
        public override bool Read(GH_IReader reader) => CastFrom(reader.GetString("xyz"));
    }

    public partial class GH_Line : GH_GeometricGoo<Line>
    {
        public GH_Line() { }
        public GH_Line(Line l) : base(l) { }
        public GH_Line(GH_Line other) : base(other.m_value) { }
        public override bool IsValid => m_value.IsValid;
        public override string TypeName => "Line";
        public override string TypeDescription => "A line segment";
        public override string ToString() => "Line (L:" + GH_Format.FormatDouble(m_value.Length) + ")";
        public override BoundingBox Boundingbox => m_value.BoundingBox;
        public override IGH_GeometricGoo DuplicateGeometry() => new GH_Line(m_value);
        public override BoundingBox GetBoundingBox(Transform xform) { var l = m_value; l.Transform(xform); return l.BoundingBox; }
        public override IGH_GeometricGoo Transform(Transform xform) { var l = m_value; l.Transform(xform); return new GH_Line(l); }
        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo && !(source is GH_Line)) source = goo.ScriptVariable();
            switch (source)
            {
                case GH_Line g: m_value = g.Value; return true;
                case Line l: m_value = l; return true;
            }
            var n = source is string s ? GH_Format.ParseNumbers(s) : null;
            if (n == null || n.Length != 6) return false;
            m_value = new Line(new Point3d(n[0], n[1], n[2]), new Point3d(n[3], n[4], n[5]));
            return true;
        }
        public override bool Write(GH_IWriter writer)
        {
            writer.SetString("from", GooText.Xyz(m_value.FromX, m_value.FromY, m_value.FromZ));
            writer.SetString("to", GooText.Xyz(m_value.ToX, m_value.ToY, m_value.ToZ));
            return true;
        }
        public override bool Read(GH_IReader reader) => CastFrom(reader.GetString("from") + "," + reader.GetString("to"));
    }

    public partial class GH_Plane : GH_GeometricGoo<Plane>
    {
        public GH_Plane() { m_value = Plane.WorldXY; }
        public GH_Plane(Plane p) : base(p) { }
        public GH_Plane(GH_Plane other) : base(other.m_value) { }
        public override bool IsValid => m_value.IsValid;
        public override string TypeName => "Plane";
        public override string TypeDescription => "A 3D plane";
        public override string ToString() =>
            "O:" + GooText.Xyz(m_value.OriginX, m_value.OriginY, m_value.OriginZ) + " Z:" + GooText.Xyz(m_value.ZAxis.X, m_value.ZAxis.Y, m_value.ZAxis.Z);
        public override BoundingBox Boundingbox => new BoundingBox(m_value.Origin, m_value.Origin);
        public override IGH_GeometricGoo DuplicateGeometry() => new GH_Plane(m_value);
        public override BoundingBox GetBoundingBox(Transform xform) { var p = m_value; p.Transform(xform); return new BoundingBox(p.Origin, p.Origin); }
        public override IGH_GeometricGoo Transform(Transform xform) { var p = m_value; p.Transform(xform); return new GH_Plane(p); }
        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo && !(source is GH_Plane)) source = goo.ScriptVariable();
            switch (source)
            {
                case GH_Plane g: m_value = g.Value; return true;
                case Plane p: m_value = p; return true;
                case Point3d o: m_value = Plane.WorldXY; m_value.Origin = o; return true;
            }
            // Text: an origin, or an origin and a normal ("0,0,0,0,0,1").
            var n = source is string s ? GH_Format.ParseNumbers(s) : null;
            if (n == null || (n.Length != 3 && n.Length != 6)) return false;
            // An origin alone gives the world XY plane moved there.
            if (n.Length == 3) { m_value = Plane.WorldXY; m_value.Origin = new Point3d(n[0], n[1], n[2]); }
            else m_value = new Plane(new Point3d(n[0], n[1], n[2]), new Vector3d(n[3], n[4], n[5]));
            return true;
        }
        public override bool Write(GH_IWriter writer)
        {
            var p = m_value;
            writer.SetString("plane", string.Join(",", new[] { p.OriginX, p.OriginY, p.OriginZ, p.XAxis.X, p.XAxis.Y, p.XAxis.Z, p.YAxis.X, p.YAxis.Y, p.YAxis.Z }.Select(x => x.ToString("R", System.Globalization.CultureInfo.InvariantCulture))));
            return true;
        }
        public override bool Read(GH_IReader reader)
        {
            var n = GH_Format.ParseNumbers(reader.GetString("plane"));
            m_value = new Plane(new Point3d(n[0], n[1], n[2]), new Vector3d(n[3], n[4], n[5]), new Vector3d(n[6], n[7], n[8]));
            return true;
        }
    }
}
