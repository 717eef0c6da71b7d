// Stand-in for the host SDK's quick casts: the primitive goo types convert to each other, compare
// and measure distances without knowing each other's classes.
using System;
using System.Drawing;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Types
{
    /// <summary>The natural type of a quick-cast value; the underscore names are an older spelling of the same values.</summary>
    public enum GH_QuickCastType
    {
        @bool, @int, num, text, col, pt, vec, complex, interval,
        _bool = @bool, _int = @int, _num = num, _pt = pt, _vec = vec
    }

    public partial interface IGH_QuickCast
    {
        GH_QuickCastType QC_Type();
        bool QC_Bool();
        int QC_Int();
        double QC_Num();
        string QC_Text();
        Color QC_Col();
        Point3d QC_Pt();
        Vector3d QC_Vec();
        Complex QC_Complex();
        Interval QC_Interval();
        int QC_CompareTo(IGH_QuickCast other);
        double QC_Distance(IGH_QuickCast other);
    }

    /// <summary>The conversions behind every quick cast; a value that can't convert throws InvalidCastException.</summary>
    static class QC
    {
        static Exception Fail(object v, string to) => new InvalidCastException($"{v} can't be cast to {to}");
        static object Parsed(string s)
        {
            if (GH_Format.ParseDouble(s, out var d)) return d;
            if (bool.TryParse(s.Trim(), out var b)) return b;
            return null;
        }

        internal static bool Bool(object v)
        {
            switch (v)
            {
                case bool b: return b;
                case int i: return i != 0;
                case double d: return d != 0;
                case Complex c: return c.Real != 0 || c.Imaginary != 0;
                case string s when Parsed(s) != null: return Bool(Parsed(s));
            }
            throw Fail(v, "Boolean");
        }
        internal static double Num(object v)
        {
            switch (v)
            {
                case bool b: return b ? 1 : 0;
                case int i: return i;
                case double d: return d;
                case Complex c: return c.Real;
                case Interval iv: return iv.Mid;
                case Vector3d vec: return vec.Length;
                case Point3d p: return new Vector3d(p.X, p.Y, p.Z).Length;
                case Color col: return col.GetBrightness();
                case string s when Parsed(s) != null: return Num(Parsed(s));
            }
            throw Fail(v, "Number");
        }
        internal static int Int(object v) => v is int i ? i : (int)Math.Round(Num(v));
        internal static string Text(object v) => v is double d ? GH_Format.FormatDouble(d) : v is bool b ? (b ? "True" : "False")
            : v is Color c ? $"{c.A},{c.R},{c.G},{c.B}" : v is Point3d p ? new GH_Point(p).ToString() : v is Vector3d x ? new GH_Vector(x).ToString()
            : v is Interval iv ? new GH_Interval(iv).ToString() : Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture);
        internal static Color Col(object v)
        {
            if (v is Color c) return c;
            if (v is int i) return Color.FromArgb(i);
            var g = new GH_Colour();
            if (v is string s && g.CastFrom(s)) return g.Value;
            if (v is double d) { var k = (int)Math.Max(0, Math.Min(255, Math.Round(d))); return Color.FromArgb(k, k, k); }
            throw Fail(v, "Colour");
        }
        internal static Point3d Pt(object v)
        {
            switch (v)
            {
                case Point3d p: return p;
                case Vector3d x: return new Point3d(x.X, x.Y, x.Z);
                case Complex c: return new Point3d(c.Real, c.Imaginary, 0);
                case Color col: return new Point3d(col.R, col.G, col.B);
                case string s when new GH_Point().CastFrom(s): var g = new GH_Point(); g.CastFrom(s); return g.Value;
            }
            var n = Num(v);
            return new Point3d(n, n, n);
        }
        internal static Vector3d Vec(object v) { var p = Pt(v); return new Vector3d(p.X, p.Y, p.Z); }
        internal static Complex Cx(object v)
        {
            if (v is Complex c) return c;
            if (v is Point3d p) return new Complex(p.X, p.Y);
            if (v is Vector3d x) return new Complex(x.X, x.Y);
            return new Complex(Num(v), 0);
        }
        internal static Interval Iv(object v)
        {
            if (v is Interval i) return i;
            var g = new GH_Interval();
            if (v is string s && g.CastFrom(s)) return g.Value;
            return new Interval(0, Num(v));
        }

        /// <summary>The type two values are compared in: the wider number type, a point for points and vectors, else text.</summary>
        static GH_QuickCastType Common(IGH_QuickCast x, IGH_QuickCast y)
        {
            GH_QuickCastType a = x.QC_Type(), b = y.QC_Type();
            // Text that reads as a number is compared as a number.
            if ((a == GH_QuickCastType.text || b == GH_QuickCastType.text) && IsNumber(x) && IsNumber(y)) return GH_QuickCastType.num;
            if (a == b) return a;
            bool Numeric(GH_QuickCastType t) => t <= GH_QuickCastType.num || t == GH_QuickCastType.complex;
            if (Numeric(a) && Numeric(b)) return (GH_QuickCastType)Math.Max((int)a, (int)b);
            if ((a == GH_QuickCastType.pt || a == GH_QuickCastType.vec) && (b == GH_QuickCastType.pt || b == GH_QuickCastType.vec)) return GH_QuickCastType.pt;
            return GH_QuickCastType.text;
        }

        static bool IsNumber(IGH_QuickCast x)
        {
            var t = x.QC_Type();
            return t <= GH_QuickCastType.num || (t == GH_QuickCastType.text && GH_Format.ParseDouble(x.QC_Text(), out _));
        }

        internal static int Compare(IGH_QuickCast a, IGH_QuickCast b)
        {
            if (b == null) return 1;
            switch (Common(a, b))
            {
                case GH_QuickCastType.@bool: return a.QC_Bool().CompareTo(b.QC_Bool());
                case GH_QuickCastType.@int: return a.QC_Int().CompareTo(b.QC_Int());
                case GH_QuickCastType.num: return a.QC_Num().CompareTo(b.QC_Num());
                case GH_QuickCastType.complex:
                    var c = a.QC_Complex(); var d = b.QC_Complex();
                    return c.Real != d.Real ? c.Real.CompareTo(d.Real) : c.Imaginary.CompareTo(d.Imaginary);
                case GH_QuickCastType.col: return a.QC_Col().ToArgb().CompareTo(b.QC_Col().ToArgb());
                case GH_QuickCastType.interval: return a.QC_Interval().CompareTo(b.QC_Interval());
                case GH_QuickCastType.pt:
                case GH_QuickCastType.vec:
                    var p = a.QC_Pt(); var q = b.QC_Pt();
                    return p.X != q.X ? p.X.CompareTo(q.X) : p.Y != q.Y ? p.Y.CompareTo(q.Y) : p.Z.CompareTo(q.Z);
            }
            return string.CompareOrdinal(a.QC_Text(), b.QC_Text());
        }

        internal static double Distance(IGH_QuickCast a, IGH_QuickCast b)
        {
            switch (Common(a, b))
            {
                case GH_QuickCastType.@bool:
                case GH_QuickCastType.@int:
                case GH_QuickCastType.num: return Math.Abs(a.QC_Num() - b.QC_Num());
                case GH_QuickCastType.complex: return (a.QC_Complex() - b.QC_Complex()).Modulus;
                case GH_QuickCastType.pt:
                case GH_QuickCastType.vec: return a.QC_Pt().DistanceTo(b.QC_Pt());
                case GH_QuickCastType.col:
                    Color x = a.QC_Col(), y = b.QC_Col();
                    return Math.Sqrt(Math.Pow(x.A - y.A, 2) + Math.Pow(x.R - y.R, 2) + Math.Pow(x.G - y.G, 2) + Math.Pow(x.B - y.B, 2));
                case GH_QuickCastType.interval:
                    Interval i = a.QC_Interval(), j = b.QC_Interval();
                    return Math.Sqrt(Math.Pow(i.T0 - j.T0, 2) + Math.Pow(i.T1 - j.T1, 2));
            }
            return GH_StringMatcher.LevenshteinDistance(a.QC_Text(), b.QC_Text());
        }
    }

    public partial class GH_Boolean : IGH_QuickCast
    {
        public GH_QuickCastType QC_Type() => GH_QuickCastType.@bool;
        public bool QC_Bool() => QC.Bool(m_value);
        public int QC_Int() => QC.Int(m_value);
        public double QC_Num() => QC.Num(m_value);
        public string QC_Text() => QC.Text(m_value);
        public Color QC_Col() => QC.Col(m_value);
        public Point3d QC_Pt() => QC.Pt(m_value);
        public Vector3d QC_Vec() => QC.Vec(m_value);
        public Complex QC_Complex() => QC.Cx(m_value);
        public Interval QC_Interval() => QC.Iv(m_value);
        public int QC_CompareTo(IGH_QuickCast other) => QC.Compare(this, other);
        public double QC_Distance(IGH_QuickCast other) => QC.Distance(this, other);
    }

    public partial class GH_Integer : IGH_QuickCast
    {
        public GH_QuickCastType QC_Type() => GH_QuickCastType.@int;
        public bool QC_Bool() => QC.Bool(m_value);
        public int QC_Int() => QC.Int(m_value);
        public double QC_Num() => QC.Num(m_value);
        public string QC_Text() => QC.Text(m_value);
        public Color QC_Col() => QC.Col(m_value);
        public Point3d QC_Pt() => QC.Pt(m_value);
        public Vector3d QC_Vec() => QC.Vec(m_value);
        public Complex QC_Complex() => QC.Cx(m_value);
        public Interval QC_Interval() => QC.Iv(m_value);
        public int QC_CompareTo(IGH_QuickCast other) => QC.Compare(this, other);
        public double QC_Distance(IGH_QuickCast other) => QC.Distance(this, other);
    }

    public partial class GH_Number : IGH_QuickCast
    {
        public GH_QuickCastType QC_Type() => GH_QuickCastType.num;
        public bool QC_Bool() => QC.Bool(m_value);
        public int QC_Int() => QC.Int(m_value);
        public double QC_Num() => QC.Num(m_value);
        public string QC_Text() => QC.Text(m_value);
        public Color QC_Col() => QC.Col(m_value);
        public Point3d QC_Pt() => QC.Pt(m_value);
        public Vector3d QC_Vec() => QC.Vec(m_value);
        public Complex QC_Complex() => QC.Cx(m_value);
        public Interval QC_Interval() => QC.Iv(m_value);
        public int QC_CompareTo(IGH_QuickCast other) => QC.Compare(this, other);
        public double QC_Distance(IGH_QuickCast other) => QC.Distance(this, other);
    }

    public partial class GH_String : IGH_QuickCast
    {
        public GH_QuickCastType QC_Type() => GH_QuickCastType.text;
        public bool QC_Bool() => QC.Bool(m_value);
        public int QC_Int() => QC.Int(m_value);
        public double QC_Num() => QC.Num(m_value);
        public string QC_Text() => QC.Text(m_value);
        public Color QC_Col() => QC.Col(m_value);
        public Point3d QC_Pt() => QC.Pt(m_value);
        public Vector3d QC_Vec() => QC.Vec(m_value);
        public Complex QC_Complex() => QC.Cx(m_value);
        public Interval QC_Interval() => QC.Iv(m_value);
        public int QC_CompareTo(IGH_QuickCast other) => QC.Compare(this, other);
        public double QC_Distance(IGH_QuickCast other) => QC.Distance(this, other);
    }

    public partial class GH_Colour : IGH_QuickCast
    {
        public GH_QuickCastType QC_Type() => GH_QuickCastType.col;
        public bool QC_Bool() => QC.Bool(m_value);
        public int QC_Int() => QC.Int(m_value);
        public double QC_Num() => QC.Num(m_value);
        public string QC_Text() => QC.Text(m_value);
        public Color QC_Col() => QC.Col(m_value);
        public Point3d QC_Pt() => QC.Pt(m_value);
        public Vector3d QC_Vec() => QC.Vec(m_value);
        public Complex QC_Complex() => QC.Cx(m_value);
        public Interval QC_Interval() => QC.Iv(m_value);
        public int QC_CompareTo(IGH_QuickCast other) => QC.Compare(this, other);
        public double QC_Distance(IGH_QuickCast other) => QC.Distance(this, other);
    }

    public partial class GH_Point : IGH_QuickCast
    {
        public GH_QuickCastType QC_Type() => GH_QuickCastType.pt;
        public bool QC_Bool() => QC.Bool(m_value);
        public int QC_Int() => QC.Int(m_value);
        public double QC_Num() => QC.Num(m_value);
        public string QC_Text() => QC.Text(m_value);
        public Color QC_Col() => QC.Col(m_value);
        public Point3d QC_Pt() => QC.Pt(m_value);
        public Vector3d QC_Vec() => QC.Vec(m_value);
        public Complex QC_Complex() => QC.Cx(m_value);
        public Interval QC_Interval() => QC.Iv(m_value);
        public int QC_CompareTo(IGH_QuickCast other) => QC.Compare(this, other);
        public double QC_Distance(IGH_QuickCast other) => QC.Distance(this, other);
    }

    public partial class GH_Vector : IGH_QuickCast
    {
        public GH_QuickCastType QC_Type() => GH_QuickCastType.vec;
        public bool QC_Bool() => QC.Bool(m_value);
        public int QC_Int() => QC.Int(m_value);
        public double QC_Num() => QC.Num(m_value);
        public string QC_Text() => QC.Text(m_value);
        public Color QC_Col() => QC.Col(m_value);
        public Point3d QC_Pt() => QC.Pt(m_value);
        public Vector3d QC_Vec() => QC.Vec(m_value);
        public Complex QC_Complex() => QC.Cx(m_value);
        public Interval QC_Interval() => QC.Iv(m_value);
        public int QC_CompareTo(IGH_QuickCast other) => QC.Compare(this, other);
        public double QC_Distance(IGH_QuickCast other) => QC.Distance(this, other);
    }

    public partial class GH_Interval : IGH_QuickCast
    {
        public GH_QuickCastType QC_Type() => GH_QuickCastType.interval;
        public bool QC_Bool() => QC.Bool(m_value);
        public int QC_Int() => QC.Int(m_value);
        public double QC_Num() => QC.Num(m_value);
        public string QC_Text() => QC.Text(m_value);
        public Color QC_Col() => QC.Col(m_value);
        public Point3d QC_Pt() => QC.Pt(m_value);
        public Vector3d QC_Vec() => QC.Vec(m_value);
        public Complex QC_Complex() => QC.Cx(m_value);
        public Interval QC_Interval() => QC.Iv(m_value);
        public int QC_CompareTo(IGH_QuickCast other) => QC.Compare(this, other);
        public double QC_Distance(IGH_QuickCast other) => QC.Distance(this, other);
    }

    public partial class GH_ComplexNumber : IGH_QuickCast
    {
        public GH_QuickCastType QC_Type() => GH_QuickCastType.complex;
        public bool QC_Bool() => QC.Bool(m_value);
        public int QC_Int() => QC.Int(m_value);
        public double QC_Num() => QC.Num(m_value);
        public string QC_Text() => QC.Text(m_value);
        public Color QC_Col() => QC.Col(m_value);
        public Point3d QC_Pt() => QC.Pt(m_value);
        public Vector3d QC_Vec() => QC.Vec(m_value);
        public Complex QC_Complex() => QC.Cx(m_value);
        public Interval QC_Interval() => QC.Iv(m_value);
        public int QC_CompareTo(IGH_QuickCast other) => QC.Compare(this, other);
        public double QC_Distance(IGH_QuickCast other) => QC.Distance(this, other);
    }
}
