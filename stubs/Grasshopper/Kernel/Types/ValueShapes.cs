// Stand-in for the host SDK's goo of value shapes (circle, arc, box, rectangle) and of branch
// paths and cultures, with their casts, text forms and archiving.
using System.Globalization;
using System.Linq;
using GH_IO.Serialization;
using Grasshopper.Kernel.Data;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Types
{
    static class ShapeText
    {
        internal static string Plane(Plane p) => string.Join(",", new[] { p.OriginX, p.OriginY, p.OriginZ, p.XAxis.X, p.XAxis.Y, p.XAxis.Z, p.YAxis.X, p.YAxis.Y, p.YAxis.Z }
            .Select(x => x.ToString("R", CultureInfo.InvariantCulture)));
        internal static Plane Plane(string s)
        {
            var n = GH_Format.ParseNumbers(s);
            return new Plane(new Point3d(n[0], n[1], n[2]), new Vector3d(n[3], n[4], n[5]), new Vector3d(n[6], n[7], n[8]));
        }
        internal static string Numbers(params double[] v) => string.Join(",", v.Select(x => x.ToString("R", CultureInfo.InvariantCulture)));
        /// <summary>Whether the transform keeps the plane's axes square (and, for circles and arcs, of one length).</summary>
        internal static bool KeepsSquare(Plane p, Transform xform, bool sameLength)
        {
            Vector3d x = p.XAxis, y = p.YAxis; x.Transform(xform); y.Transform(xform);
            return System.Math.Abs(x * y) + (sameLength ? System.Math.Abs(x * x - y * y) : 0) <= Rhino.RhinoMath.SqrtEpsilon * (x * x + y * y);
        }
    }

    public partial class GH_Circle : GH_GeometricGoo<Circle>
    {
        public GH_Circle() { m_value = Circle.Unset; }
        public GH_Circle(Circle c) : base(c) { }
        public override bool IsValid => m_value.IsValid;
        public override string TypeName => "Circle";
        public override string TypeDescription => "A circle";
        public override string ToString() => "Circle (R:" + GH_Format.FormatDouble(m_value.Radius) + ")";
        public override BoundingBox Boundingbox => m_value.BoundingBox;
        public override IGH_GeometricGoo DuplicateGeometry() => new GH_Circle(m_value);
        public override BoundingBox GetBoundingBox(Transform xform) => Transform(xform).Boundingbox;
        /// <summary>A circle while the transform keeps its plane's axes square and of one length, else its NURBS form moved.</summary>
        public override IGH_GeometricGoo Transform(Transform xform)
        {
            if (!ShapeText.KeepsSquare(m_value.Plane, xform, true))
            {
                var n = m_value.ToNurbsCurve(); n.Transform(xform);
                return new GH_Curve(n);
            }
            var c = m_value; c.Transform(xform); return new GH_Circle(c);
        }
        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo && !(source is GH_Circle)) source = goo.ScriptVariable();
            switch (source)
            {
                case GH_Circle g: m_value = g.Value; return true;
                case Circle c: m_value = c; return true;
                case Arc a when a.IsCircle: m_value = new Circle(a); return true;
            }
            // Text: a radius, or a centre and a radius ("x,y,z,r"), in the world XY plane.
            var n = source is string s ? GH_Format.ParseNumbers(s) : null;
            if (n == null || (n.Length != 1 && n.Length != 4)) return false;
            m_value = n.Length == 1 ? new Circle(n[0]) : new Circle(new Point3d(n[0], n[1], n[2]), n[3]);
            return true;
        }
        public override bool CastTo<Q>(ref Q target)
        {
            if (typeof(Q) == typeof(Arc)) { target = (Q)(object)new Arc(m_value, 2 * System.Math.PI); return true; }
            if (typeof(Q) == typeof(Plane)) { target = (Q)(object)m_value.Plane; return true; }
            return base.CastTo(ref target);
        }
        public override bool Write(GH_IWriter writer) { writer.SetString("plane", ShapeText.Plane(m_value.Plane)); writer.SetDouble("radius", m_value.Radius); return true; }
        public override bool Read(GH_IReader reader) { m_value = new Circle(ShapeText.Plane(reader.GetString("plane")), reader.GetDouble("radius")); return true; }
    }

    public partial class GH_Arc : GH_GeometricGoo<Arc>
    {
        public GH_Arc() { m_value = Arc.Unset; }
        public GH_Arc(Arc a) : base(a) { }
        public override bool IsValid => m_value.IsValid;
        public override string TypeName => "Arc";
        public override string TypeDescription => "A circular arc";
        public override string ToString() => "Arc (R:" + GH_Format.FormatDouble(m_value.Radius) + ", A:" + GH_Format.FormatDouble(m_value.Angle) + ")";
        public override BoundingBox Boundingbox => m_value.BoundingBox();
        public override IGH_GeometricGoo DuplicateGeometry() => new GH_Arc(m_value);
        public override BoundingBox GetBoundingBox(Transform xform) => Transform(xform).Boundingbox;
        /// <summary>An arc while the transform keeps its plane's axes square and of one length, else its NURBS form moved.</summary>
        public override IGH_GeometricGoo Transform(Transform xform)
        {
            if (!ShapeText.KeepsSquare(m_value.Plane, xform, true)) { var n = m_value.ToNurbsCurve(); n.Transform(xform); return new GH_Curve(n); }
            var a = m_value; a.Transform(xform); return new GH_Arc(a);
        }
        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo && !(source is GH_Arc)) source = goo.ScriptVariable();
            switch (source)
            {
                case GH_Arc g: m_value = g.Value; return true;
                case Arc a: m_value = a; return true;
                case Circle c: m_value = new Arc(c, 2 * System.Math.PI); return true;
            }
            return false;
        }
        public override bool CastTo<Q>(ref Q target)
        {
            if (typeof(Q) == typeof(Circle)) { target = (Q)(object)new Circle(m_value); return true; }
            if (typeof(Q) == typeof(Plane)) { target = (Q)(object)m_value.Plane; return true; }
            return base.CastTo(ref target);
        }
        public override bool Write(GH_IWriter writer)
        {
            writer.SetString("plane", ShapeText.Plane(m_value.Plane));
            writer.SetString("arc", ShapeText.Numbers(m_value.Radius, m_value.StartAngle, m_value.EndAngle));
            return true;
        }
        public override bool Read(GH_IReader reader)
        {
            var n = GH_Format.ParseNumbers(reader.GetString("arc"));
            m_value = new Arc(new Circle(ShapeText.Plane(reader.GetString("plane")), n[0]), new Interval(n[1], n[2]));
            return true;
        }
    }

    public partial class GH_Box : GH_GeometricGoo<Box>
    {
        public GH_Box() { m_value = Box.Unset; }
        public GH_Box(Box b) : base(b) { }
        public GH_Box(BoundingBox b) : base(new Box(b)) { }
        public override bool IsValid => m_value.IsValid;
        public override string TypeName => "Box";
        public override string TypeDescription => "An oriented box";
        public override string ToString() => "Box (V:" + GH_Format.FormatDouble(m_value.Volume) + ")";
        public override BoundingBox Boundingbox => m_value.BoundingBox;
        public override IGH_GeometricGoo DuplicateGeometry() => new GH_Box(m_value);
        public override BoundingBox GetBoundingBox(Transform xform) => Transform(xform).Boundingbox;
        /// <summary>A box spanning the moved corners while the transform keeps its edges square, else a Brep through them.</summary>
        public override IGH_GeometricGoo Transform(Transform xform)
        {
            var c = m_value.GetCorners(); for (int i = 0; i < 8; i++) c[i].Transform(xform);
            Vector3d x = c[1] - c[0], y = c[3] - c[0], z = c[4] - c[0];
            if (System.Math.Abs(x * y) + System.Math.Abs(y * z) + System.Math.Abs(z * x) > Rhino.RhinoMath.SqrtEpsilon * (x * x + y * y + z * z))
                return new GH_Brep(Brep.CreateFromBox(c));
            var p = m_value.Plane; p.Transform(xform);
            Interval Span(Vector3d a) => new Interval(c.Min(q => (q - p.Origin) * a), c.Max(q => (q - p.Origin) * a));
            return new GH_Box(new Box(p, Span(p.XAxis), Span(p.YAxis), Span(p.ZAxis)));
        }
        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo && !(source is GH_Box)) source = goo.ScriptVariable();
            switch (source)
            {
                case GH_Box g: m_value = g.Value; return true;
                case Box b: m_value = b; return true;
                case BoundingBox bb: m_value = new Box(bb); return true;
                case Rectangle3d r: m_value = new Box(r.Plane, r.X, r.Y, new Interval(0, 0)); return true;
            }
            // Text: two opposite corners "x0,y0,z0,x1,y1,z1" of a world-aligned box.
            var n = source is string s ? GH_Format.ParseNumbers(s) : null;
            if (n == null || n.Length != 6) return false;
            m_value = new Box(new BoundingBox(new[] { new Point3d(n[0], n[1], n[2]), new Point3d(n[3], n[4], n[5]) }));
            return true;
        }
        public override bool CastTo<Q>(ref Q target)
        {
            if (typeof(Q) == typeof(BoundingBox)) { target = (Q)(object)m_value.BoundingBox; return true; }
            return base.CastTo(ref target);
        }
        public override bool Write(GH_IWriter writer)
        {
            writer.SetString("plane", ShapeText.Plane(m_value.Plane));
            writer.SetString("size", ShapeText.Numbers(m_value.X.T0, m_value.X.T1, m_value.Y.T0, m_value.Y.T1, m_value.Z.T0, m_value.Z.T1));
            return true;
        }
        public override bool Read(GH_IReader reader)
        {
            var n = GH_Format.ParseNumbers(reader.GetString("size"));
            m_value = new Box(ShapeText.Plane(reader.GetString("plane")), new Interval(n[0], n[1]), new Interval(n[2], n[3]), new Interval(n[4], n[5]));
            return true;
        }
    }

    public partial class GH_Rectangle : GH_GeometricGoo<Rectangle3d>
    {
        public GH_Rectangle() { m_value = Rectangle3d.Unset; }
        public GH_Rectangle(Rectangle3d r) : base(r) { }
        public override bool IsValid => m_value.IsValid;
        public override string TypeName => "Rectangle";
        public override string TypeDescription => "A rectangle";
        public override string ToString() => "Rectangle (" + GH_Format.FormatDouble(m_value.Width) + " x " + GH_Format.FormatDouble(m_value.Height) + ")";
        public override BoundingBox Boundingbox => m_value.BoundingBox;
        public override IGH_GeometricGoo DuplicateGeometry() => new GH_Rectangle(m_value);
        public override BoundingBox GetBoundingBox(Transform xform) => Transform(xform).Boundingbox;
        /// <summary>A rectangle while the transform keeps its edges square, else its polyline curve moved.</summary>
        public override IGH_GeometricGoo Transform(Transform xform)
        {
            if (!ShapeText.KeepsSquare(m_value.Plane, xform, false)) { var c = new PolylineCurve(m_value.ToPolyline()); c.Transform(xform); return new GH_Curve(c); }
            var r = m_value; r.Transform(xform); return new GH_Rectangle(r);
        }
        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo && !(source is GH_Rectangle)) source = goo.ScriptVariable();
            switch (source)
            {
                case GH_Rectangle g: m_value = g.Value; return true;
                case Rectangle3d r: m_value = r; return true;
            }
            // Text: "width,height" on the world XY plane, or two corners "x0,y0,x1,y1".
            var n = source is string s ? GH_Format.ParseNumbers(s) : null;
            if (n == null || (n.Length != 2 && n.Length != 4)) return false;
            m_value = n.Length == 2 ? new Rectangle3d(Plane.WorldXY, n[0], n[1])
                : new Rectangle3d(Plane.WorldXY, new Point3d(n[0], n[1], 0), new Point3d(n[2], n[3], 0));
            return true;
        }
        public override bool CastTo<Q>(ref Q target)
        {
            if (typeof(Q) == typeof(Polyline)) { target = (Q)(object)m_value.ToPolyline(); return true; }
            if (typeof(Q) == typeof(Plane)) { target = (Q)(object)m_value.Plane; return true; }
            return base.CastTo(ref target);
        }
        public override bool Write(GH_IWriter writer)
        {
            writer.SetString("plane", ShapeText.Plane(m_value.Plane));
            writer.SetString("size", ShapeText.Numbers(m_value.X.T0, m_value.X.T1, m_value.Y.T0, m_value.Y.T1));
            return true;
        }
        public override bool Read(GH_IReader reader)
        {
            var n = GH_Format.ParseNumbers(reader.GetString("size"));
            m_value = new Rectangle3d(ShapeText.Plane(reader.GetString("plane")), new Interval(n[0], n[1]), new Interval(n[2], n[3]));
            return true;
        }
    }

    /// <summary>A branch path as data.</summary>
    public partial class GH_StructurePath : GH_Goo<GH_Path>
    {
        public GH_StructurePath() { m_value = new GH_Path(0); }
        public GH_StructurePath(GH_Path path) : base(path) { }
        public override bool IsValid => m_value != null && m_value.Length > 0 && m_value.Indices.All(i => i >= 0);
        public override string TypeName => "Path";
        public override string TypeDescription => "A data tree branch path";
        public override IGH_Goo Duplicate() => new GH_StructurePath(new GH_Path(m_value));
        public override string ToString() => m_value?.ToString() ?? "<null>";
        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo && !(source is GH_StructurePath)) source = goo.ScriptVariable();
            switch (source)
            {
                case GH_StructurePath g: m_value = g.Value; return true;
                case GH_Path p: m_value = p; return true;
                case int i: m_value = new GH_Path(i); return true;
                case string s when GH_Path.TryParse(s, out var path): m_value = path; return true;
            }
            return false;
        }
        public override bool Write(GH_IWriter writer) { writer.SetString("path", ToString()); return true; }
        public override bool Read(GH_IReader reader) => CastFrom(reader.GetString("path"));
    }

    /// <summary>A culture (language and formatting rules) as data; text casts by culture name or display name.</summary>
    public partial class GH_Culture : GH_Goo<CultureInfo>
    {
        public GH_Culture() { m_value = CultureInfo.InvariantCulture; }
        public GH_Culture(CultureInfo c) : base(c) { }
        public override bool IsValid => m_value != null;
        public override string TypeName => "Culture";
        public override string TypeDescription => "Culture and language settings";
        public override IGH_Goo Duplicate() => new GH_Culture(m_value);
        public override string ToString() => m_value == null ? "<null>" : m_value.Name.Length == 0 ? "Invariant" : m_value.Name;
        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo && !(source is GH_Culture)) source = goo.ScriptVariable();
            switch (source)
            {
                case GH_Culture g: m_value = g.Value; return true;
                case CultureInfo c: m_value = c; return true;
                case int lcid: try { m_value = new CultureInfo(lcid); return true; } catch (CultureNotFoundException) { return false; }
                case string s:
                    s = s.Trim();
                    if (s.Equals("Invariant", System.StringComparison.OrdinalIgnoreCase)) { m_value = CultureInfo.InvariantCulture; return true; }
                    foreach (var c in CultureInfo.GetCultures(CultureTypes.AllCultures))
                        if (c.Name.Equals(s, System.StringComparison.OrdinalIgnoreCase) || c.EnglishName.Equals(s, System.StringComparison.OrdinalIgnoreCase))
                        { m_value = c; return true; }
                    return false;
            }
            return false;
        }
        public override bool Write(GH_IWriter writer) { writer.SetString("culture", m_value.Name); return true; }
        public override bool Read(GH_IReader reader) { m_value = CultureInfo.GetCultureInfo(reader.GetString("culture")); return true; }
    }
}
