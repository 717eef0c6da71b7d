// Stand-in for the host SDK's quick casts: primitive goo read as boolean, integer, number, complex,
// point, vector, colour, text or domain, compared and measured within the wider of two kinds.
using System;
using System.Collections.Generic;
using System.Drawing;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Types
{
    public enum GH_QuickCastType
    {
        _bool, _int, _num, _complex, _pt, _vec, _col, _text, _interval,
        @bool = _bool, @int = _int, num = _num, complex = _complex, pt = _pt, vec = _vec, col = _col, text = _text, interval = _interval
    }

    public partial interface IGH_QuickCast
    {
        GH_QuickCastType QC_Type { get; }
        int QC_Hash();
        bool QC_Bool();
        int QC_Int();
        double QC_Num();
        Complex QC_Complex();
        Point3d QC_Pt();
        Vector3d QC_Vec();
        Color QC_Col();
        string QC_Text();
        Interval QC_Interval();
        int QC_CompareTo(IGH_QuickCast other);
        double QC_Distance(IGH_QuickCast other);
    }

    /// <summary>Comparison and distance of two quick-cast values, in the wider kind of the two.</summary>
    static class QuickCast
    {
        static GH_QuickCastType Wider(IGH_QuickCast a, IGH_QuickCast b) => a.QC_Type > b.QC_Type ? a.QC_Type : b.QC_Type;

        internal static int Compare(IGH_QuickCast a, IGH_QuickCast b)
        {
            switch (Wider(a, b))
            {
                case GH_QuickCastType._bool:
                case GH_QuickCastType._int: return a.QC_Int().CompareTo(b.QC_Int());
                case GH_QuickCastType._num: return a.QC_Num().CompareTo(b.QC_Num());
                case GH_QuickCastType._complex:
                    var x = a.QC_Complex(); var y = b.QC_Complex();
                    return x.Real != y.Real ? x.Real.CompareTo(y.Real) : x.Imaginary.CompareTo(y.Imaginary);
                case GH_QuickCastType._pt:
                case GH_QuickCastType._vec:
                    var p = a.QC_Vec(); var q = b.QC_Vec();
                    return p.X != q.X ? p.X.CompareTo(q.X) : p.Y != q.Y ? p.Y.CompareTo(q.Y) : p.Z.CompareTo(q.Z);
                case GH_QuickCastType._col: return a.QC_Col().ToArgb().CompareTo(b.QC_Col().ToArgb());
                case GH_QuickCastType._interval:
                    var i = a.QC_Interval(); var j = b.QC_Interval();
                    return i.T0 != j.T0 ? i.T0.CompareTo(j.T0) : i.T1.CompareTo(j.T1);
                default: return string.CompareOrdinal(a.QC_Text(), b.QC_Text());
            }
        }

        internal static double Distance(IGH_QuickCast a, IGH_QuickCast b)
        {
            switch (Wider(a, b))
            {
                case GH_QuickCastType._bool:
                case GH_QuickCastType._int:
                case GH_QuickCastType._num: return Math.Abs(a.QC_Num() - b.QC_Num());
                case GH_QuickCastType._complex:
                    var x = a.QC_Complex(); var y = b.QC_Complex();
                    return Math.Sqrt(Math.Pow(x.Real - y.Real, 2) + Math.Pow(x.Imaginary - y.Imaginary, 2));
                case GH_QuickCastType._pt:
                case GH_QuickCastType._vec: return (a.QC_Vec() - b.QC_Vec()).Length;
                case GH_QuickCastType._col:
                    Color c = a.QC_Col(), d = b.QC_Col();
                    return Math.Sqrt(Math.Pow(c.A - d.A, 2) + Math.Pow(c.R - d.R, 2) + Math.Pow(c.G - d.G, 2) + Math.Pow(c.B - d.B, 2));
                case GH_QuickCastType._interval:
                    var i = a.QC_Interval(); var j = b.QC_Interval();
                    return Math.Abs(i.T0 - j.T0) + Math.Abs(i.T1 - j.T1);
                default: return GH_StringMatcher.LevenshteinDistance(a.QC_Text(), b.QC_Text());
            }
        }

        internal static InvalidCastException Fail(IGH_Goo goo, string to) => new InvalidCastException($"{goo.TypeName} cannot be read as {to}");
    }

    /// <summary>A set of quick-cast values; two values are the same when they compare equal.</summary>
    public partial class IGH_QuickCastTable
    {
        readonly List<IGH_QuickCast> _items = new List<IGH_QuickCast>();
        public int Count => _items.Count;
        public bool IsDefined(IGH_QuickCast item) => _items.Exists(x => x.QC_CompareTo(item) == 0);
        public void AddItem(IGH_QuickCast item) { if (!IsDefined(item)) _items.Add(item); }
    }

    /// <summary>A quick-cast goo reads its value as every kind it can become; the rest throw.</summary>
    public abstract partial class GH_Goo<T>
    {
        public virtual int QC_Hash() => m_value?.GetHashCode() ?? 0;
        public virtual bool QC_Bool() => QC_Num() != 0;
        public virtual int QC_Int() => (int)Math.Round(QC_Num());
        public virtual double QC_Num() => throw QuickCast.Fail(this, "number");
        public virtual Complex QC_Complex() => new Complex(QC_Num(), 0);
        public virtual Point3d QC_Pt() => new Point3d(QC_Vec());
        public virtual Vector3d QC_Vec() { var n = QC_Num(); return new Vector3d(n, n, n); }
        public virtual Color QC_Col() { var n = Math.Max(0, Math.Min(255, QC_Int())); return Color.FromArgb(n, n, n); }
        public virtual string QC_Text() => ToString();
        public virtual Interval QC_Interval() { var n = QC_Num(); return new Interval(n, n); }
        public int QC_CompareTo(IGH_QuickCast other) => QuickCast.Compare((IGH_QuickCast)this, other);
        public double QC_Distance(IGH_QuickCast other) => QuickCast.Distance((IGH_QuickCast)this, other);
    }

    public partial class GH_Boolean : IGH_QuickCast
    {
        public GH_QuickCastType QC_Type => GH_QuickCastType._bool;
        public override double QC_Num() => m_value ? 1 : 0;
    }
    public partial class GH_Integer : IGH_QuickCast
    {
        public GH_QuickCastType QC_Type => GH_QuickCastType._int;
        public override double QC_Num() => m_value;
        public override int QC_Int() => m_value;
    }
    public partial class GH_Number : IGH_QuickCast
    {
        public GH_QuickCastType QC_Type => GH_QuickCastType._num;
        public override double QC_Num() => m_value;
    }
    public partial class GH_String : IGH_QuickCast
    {
        public GH_QuickCastType QC_Type => GH_QuickCastType._text;
        public override double QC_Num() { var n = new GH_Number(); if (!n.CastFrom(m_value)) throw QuickCast.Fail(this, "number"); return n.Value; }
        public override string QC_Text() => m_value;
    }
    public partial class GH_Point : IGH_QuickCast
    {
        public GH_QuickCastType QC_Type => GH_QuickCastType._pt;
        public override double QC_Num() => new Vector3d(m_value).Length;
        public override Point3d QC_Pt() => m_value;
        public override Vector3d QC_Vec() => new Vector3d(m_value);
    }
    public partial class GH_Vector : IGH_QuickCast
    {
        public GH_QuickCastType QC_Type => GH_QuickCastType._vec;
        public override double QC_Num() => m_value.Length;
        public override Vector3d QC_Vec() => m_value;
    }
    public partial class GH_Colour : IGH_QuickCast
    {
        public GH_QuickCastType QC_Type => GH_QuickCastType._col;
        public override double QC_Num() => m_value.GetBrightness();
        public override Color QC_Col() => m_value;
        public override Vector3d QC_Vec() => new Vector3d(m_value.R, m_value.G, m_value.B);
    }
    public partial class GH_Interval : IGH_QuickCast
    {
        public GH_QuickCastType QC_Type => GH_QuickCastType._interval;
        public override double QC_Num() => m_value.Length;
        public override Interval QC_Interval() => m_value;
    }
}

// The text distance is the kernel's own utility (Grasshopper.Kernel), which the quick casts use.
namespace Grasshopper.Kernel
{
    public static partial class GH_StringMatcher
    {
        /// <summary>The number of single-character edits that turn one text into the other.</summary>
        public static int LevenshteinDistance(string a, string b)
        {
            a = a ?? ""; b = b ?? "";
            var d = new int[b.Length + 1];
            for (int j = 0; j <= b.Length; j++) d[j] = j;
            for (int i = 1; i <= a.Length; i++)
            {
                int prev = d[0]; d[0] = i;
                for (int j = 1; j <= b.Length; j++)
                {
                    int t = d[j];
                    d[j] = Math.Min(Math.Min(d[j] + 1, d[j - 1] + 1), prev + (a[i - 1] == b[j - 1] ? 0 : 1));
                    prev = t;
                }
            }
            return d[b.Length];
        }
    }
}
