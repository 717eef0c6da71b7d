// Stand-in for the host SDK's curve goo: a freeform curve with its casts, text form and archiving.
using System;
using System.Linq;
using GH_IO.Serialization;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Types
{
    public partial class GH_Curve : GH_GeometricGoo<Curve>
    {
        public GH_Curve() { }
        public GH_Curve(Curve curve) : base(curve) { }
        public GH_Curve(GH_Curve other) : base(other.m_value?.DuplicateCurve()) { }
        public override bool IsValid => m_value != null && m_value.IsValid;
        public override string TypeName => "Curve";
        public override string TypeDescription => "Contains a collection of generic curves";
        public override string ToString()
        {
            if (m_value == null) return "Null Curve";
            var kind = m_value is LineCurve ? "Line" : m_value is PolylineCurve ? "Polyline" : m_value is ArcCurve a ? (a.IsCompleteCircle ? "Circle" : "Arc")
                : m_value is PolyCurve ? "PolyCurve" : "Nurbs";
            return $"{kind} Curve (L:{GH_Format.FormatDouble(m_value.GetLength())}) {Pt(m_value.PointAtStart)} to {Pt(m_value.PointAtEnd)}";
        }
        // rounding noise (like the sine of a full turn) shows as zero
        static string Pt(Point3d p) => GooText.Xyz(Math.Round(p.X, 10) + 0.0, Math.Round(p.Y, 10) + 0.0, Math.Round(p.Z, 10) + 0.0);
        public override BoundingBox Boundingbox => Freeform.Box(m_value);
        public override IGH_GeometricGoo DuplicateGeometry() => new GH_Curve(this);
        public override BoundingBox GetBoundingBox(Transform xform) => Freeform.Box(Freeform.Moved(m_value, xform));
        public override IGH_GeometricGoo Transform(Transform xform) => new GH_Curve(Freeform.Moved(m_value, xform));

        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo && !(source is GH_Curve)) source = goo.ScriptVariable();
            var c = ToCurve(source);
            if (c == null) return false;
            m_value = c;
            return true;
        }

        /// <summary>The curve a value stands for: curves, lines, circles, arcs, ellipses, polylines, rectangles, or text.</summary>
        internal static Curve ToCurve(object source)
        {
            switch (source)
            {
                case GH_Curve g: return g.m_value;
                case Curve c: return c;
                case Line l: return l.IsValid ? new LineCurve(l) : null;
                case Circle c: return c.IsValid ? new ArcCurve(c) : null;
                case Arc a: return a.IsValid ? new ArcCurve(a) : null;
                case Ellipse e: return e.IsValid ? e.ToNurbsCurve() : null;
                case Polyline p: return p.Count > 1 ? new PolylineCurve(p) : null;
                case Rectangle3d r: return r.IsValid ? new PolylineCurve(r.ToPolyline()) : null;
                case string s: return Parse(s);
            }
            return null;
        }

        /// <summary>Text: a line "x0,y0,z0,x1,y1,z1", or a polyline as three or more points "{x,y,z} {x,y,z} ...".</summary>
        static Curve Parse(string s)
        {
            var n = GH_Format.ParseNumbers(new string(s.Where(ch => ch != '{' && ch != '}' && ch != '(' && ch != ')').ToArray()));
            if (n == null || n.Length < 6 || n.Length % 3 != 0) return null;
            var pts = Enumerable.Range(0, n.Length / 3).Select(i => new Point3d(n[3 * i], n[3 * i + 1], n[3 * i + 2])).ToList();
            return pts.Count == 2 ? (Curve)new LineCurve(pts[0], pts[1]) : new PolylineCurve(pts);
        }

        public override bool CastTo<Q>(ref Q target)
        {
            if (m_value == null) return false;
            object r = null;
            var t = typeof(Q);
            if ((t == typeof(Line) || t == typeof(GH_Line)) && m_value.IsLinear()) r = new Line(m_value.PointAtStart, m_value.PointAtEnd);
            else if ((t == typeof(Polyline)) && m_value.TryGetPolyline(out var pl)) r = pl;
            else if ((t == typeof(Circle) || t == typeof(GH_Circle)) && m_value.TryGetCircle(out var c)) r = c;
            else if ((t == typeof(Arc) || t == typeof(GH_Arc)) && m_value.TryGetArc(out var a)) r = a;
            if (r == null) return base.CastTo(ref target);
            if (t == typeof(GH_Line)) r = new GH_Line((Line)r);
            else if (t == typeof(GH_Circle)) r = new GH_Circle((Circle)r);
            else if (t == typeof(GH_Arc)) r = new GH_Arc((Arc)r);
            target = (Q)r;
            return true;
        }

        /// <summary>
        /// Curves are stored as this stub's own number text, under the keys arc, polyline, or
        /// degree, points and knots. The SDK's curve goo stores the curve as binary geometry data,
        /// so an archive written by one cannot be read by the other.
        /// </summary>
        public override bool Write(GH_IWriter writer) { if (m_value != null) Freeform.WriteCurve(writer, m_value); return true; }
        public override bool Read(GH_IReader reader) { m_value = Freeform.ReadCurve(reader); return true; }
    }

    /// <summary>What the freeform goo share: measuring, moving copies, and writing curves to archives.</summary>
    static partial class Freeform
    {
        internal static BoundingBox Box(GeometryBase g) => g?.GetBoundingBox(true) ?? BoundingBox.Empty;
        internal static T Moved<T>(T g, Transform xform) where T : GeometryBase
        {
            if (g == null) return null;
            var d = (T)g.Duplicate();
            d.Transform(xform);
            return d;
        }

        static string Pt(Point3d p) => ShapeText.Numbers(p.X, p.Y, p.Z);

        /// <summary>Lines and polylines as their points, arcs as plane and angles, the rest as NURBS.</summary>
        internal static void WriteCurve(GH_IWriter w, Curve c)
        {
            if (c is ArcCurve ac)
            {
                w.SetString("arc", ShapeText.Plane(ac.Arc.Plane) + "," + ShapeText.Numbers(ac.Arc.Radius, ac.Arc.StartAngle, ac.Arc.EndAngle));
                return;
            }
            if (c.Degree == 1 && c.TryGetPolyline(out var pl))
            {
                w.SetString("polyline", string.Join(",", pl.Select(Pt)));
                return;
            }
            var n = c.ToNurbsCurve();
            w.SetInt32("degree", n.Degree);
            w.SetString("points", string.Join(",", n.Points.Select(p => Pt(p.Location) + "," + ShapeText.Numbers(p.Weight))));
            w.SetString("knots", ShapeText.Numbers(n.Knots.ToArray()));
        }

        internal static Curve ReadCurve(GH_IReader r)
        {
            if (r.ItemExists("arc"))
            {
                var a = GH_Format.ParseNumbers(r.GetString("arc"));
                var plane = new Plane(new Point3d(a[0], a[1], a[2]), new Vector3d(a[3], a[4], a[5]), new Vector3d(a[6], a[7], a[8]));
                return new ArcCurve(new Arc(new Circle(plane, a[9]), new Interval(a[10], a[11])));
            }
            if (r.ItemExists("polyline"))
            {
                var p = GH_Format.ParseNumbers(r.GetString("polyline"));
                var pts = Enumerable.Range(0, p.Length / 3).Select(i => new Point3d(p[3 * i], p[3 * i + 1], p[3 * i + 2])).ToList();
                return pts.Count == 2 ? (Curve)new LineCurve(pts[0], pts[1]) : new PolylineCurve(pts);
            }
            if (!r.ItemExists("degree")) return null;
            var cp = GH_Format.ParseNumbers(r.GetString("points"));
            var knots = GH_Format.ParseNumbers(r.GetString("knots"));
            var n = new NurbsCurve(r.GetInt32("degree"), cp.Length / 4);
            for (int i = 0; i < n.Points.Count; i++) n.Points[i] = new ControlPoint(new Point3d(cp[4 * i], cp[4 * i + 1], cp[4 * i + 2]), cp[4 * i + 3]);
            for (int i = 0; i < n.Knots.Count; i++) n.Knots[i] = knots[i];
            return n;
        }
    }
}
