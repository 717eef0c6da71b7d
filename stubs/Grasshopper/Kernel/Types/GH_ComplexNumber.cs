// Stand-in for the host SDK's complex numbers: the value type and its goo.
using System;
using System.Globalization;
using GH_IO.Serialization;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Types
{
    public partial struct Complex
    {
        public Complex(double real, double imaginary) { Real = real; Imaginary = imaginary; }
        public double Real { get; set; }
        public double Imaginary { get; set; }
        public static Complex Zero => new Complex(0, 0);
        public static Complex NaN => new Complex(double.NaN, double.NaN);
        public bool IsValid => !double.IsNaN(Real) && !double.IsNaN(Imaginary) && !double.IsInfinity(Real) && !double.IsInfinity(Imaginary);
        public double Modulus => Math.Sqrt(Real * Real + Imaginary * Imaginary);
        public double Argument => Math.Atan2(Imaginary, Real);

        public static Complex operator +(Complex a, Complex b) => new Complex(a.Real + b.Real, a.Imaginary + b.Imaginary);
        public static Complex operator -(Complex a, Complex b) => new Complex(a.Real - b.Real, a.Imaginary - b.Imaginary);
        public static Complex operator -(Complex a) => new Complex(-a.Real, -a.Imaginary);
        public static Complex operator *(Complex a, Complex b) =>
            new Complex(a.Real * b.Real - a.Imaginary * b.Imaginary, a.Real * b.Imaginary + a.Imaginary * b.Real);
        public static Complex operator /(Complex a, Complex b)
        {
            var d = b.Real * b.Real + b.Imaginary * b.Imaginary;
            return new Complex((a.Real * b.Real + a.Imaginary * b.Imaginary) / d, (a.Imaginary * b.Real - a.Real * b.Imaginary) / d);
        }
        public static implicit operator Complex(double d) => new Complex(d, 0);

        public override string ToString()
        {
            var r = GH_Format.FormatDouble(Real);
            if (Imaginary == 0) return r;
            return (Real == 0 ? "" : r + (Imaginary < 0 ? "-" : "+")) + GH_Format.FormatDouble(Real == 0 ? Imaginary : Math.Abs(Imaginary)) + "i";
        }

        /// <summary>Reads "a", "bi", "a+bi" or "a-bi".</summary>
        public static bool TryParse(string s, out Complex c)
        {
            c = Zero;
            s = (s ?? "").Replace(" ", "");
            if (!s.EndsWith("i")) { if (!GH_Format.ParseDouble(s, out var r)) return false; c = new Complex(r, 0); return true; }
            var body = s.Substring(0, s.Length - 1);
            var k = Math.Max(body.LastIndexOf('+'), body.LastIndexOf('-'));
            while (k > 0 && (body[k - 1] == 'e' || body[k - 1] == 'E')) k = Math.Max(body.LastIndexOf('+', k - 1), body.LastIndexOf('-', k - 1));
            string re = k > 0 ? body.Substring(0, k) : "0", im = k > 0 ? body.Substring(k) : body;
            if (im == "" || im == "+" || im == "-") im += "1";
            if (!GH_Format.ParseDouble(re, out var a) || !GH_Format.ParseDouble(im, out var b)) return false;
            c = new Complex(a, b);
            return true;
        }
    }

    public partial class GH_ComplexNumber : GH_Goo<Complex>, IGH_QuickCast
    {
        public GH_QuickCastType QC_Type => GH_QuickCastType._complex;
        public override double QC_Num() => m_value.Real;
        public override Complex QC_Complex() => m_value;
        public override Vector3d QC_Vec() => new Vector3d(m_value.Real, m_value.Imaginary, 0);

        public GH_ComplexNumber() { }
        public GH_ComplexNumber(Complex c) : base(c) { }
        public override bool IsValid => m_value.IsValid;
        public override string TypeName => "Complex";
        public override string TypeDescription => "A complex number";
        public override IGH_Goo Duplicate() => new GH_ComplexNumber(m_value);
        public override string ToString() => m_value.ToString();
        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo && !(source is GH_ComplexNumber)) source = goo.ScriptVariable();
            switch (source)
            {
                case GH_ComplexNumber g: m_value = g.Value; return true;
                case Complex c: m_value = c; return true;
                case double d: m_value = d; return true;
                case int i: m_value = i; return true;
                case string s: return Complex.TryParse(s, out m_value);
            }
            return false;
        }
        public override bool Write(GH_IWriter writer) { writer.SetDouble("re", m_value.Real); writer.SetDouble("im", m_value.Imaginary); return true; }
        public override bool Read(GH_IReader reader) { m_value = new Complex(reader.GetDouble("re"), reader.GetDouble("im")); return true; }
    }
}
