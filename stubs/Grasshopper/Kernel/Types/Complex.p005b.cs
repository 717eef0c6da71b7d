// Stand-in for the host SDK: complex number arithmetic and functions (principal branches).
using System;

namespace Grasshopper.Kernel.Types
{
    public partial struct Complex
    {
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

        static readonly Complex I = new Complex(0, 1);
        public Complex Exponential() { var m = Math.Exp(Real); return new Complex(m * Math.Cos(Imaginary), m * Math.Sin(Imaginary)); }
        public Complex Log() => new Complex(Math.Log(Modulus), Argument);
        public Complex Log10() => Log() / Math.Log(10);
        public Complex Square() => this * this;
        public Complex SquareRoot() { var r = Math.Sqrt(Modulus); var t = Argument / 2; return new Complex(r * Math.Cos(t), r * Math.Sin(t)); }
        /// <summary>this^w = exp(w ln this); zero to any power is zero.</summary>
        public Complex Power(Complex w) => Real == 0 && Imaginary == 0 ? Zero : (w * Log()).Exponential();
        public Complex Sin() => new Complex(Math.Sin(Real) * Math.Cosh(Imaginary), Math.Cos(Real) * Math.Sinh(Imaginary));
        public Complex Cos() => new Complex(Math.Cos(Real) * Math.Cosh(Imaginary), -Math.Sin(Real) * Math.Sinh(Imaginary));
        public Complex Tan() => Sin() / Cos();
        public Complex Secant() => 1.0 / Cos();
        public Complex Cosecant() => 1.0 / Sin();
        public Complex CoTan() => Cos() / Sin();
        public Complex ASin() => -I * (I * this + (1.0 - Square()).SquareRoot()).Log();
        public Complex ACos() => -I * (this + I * (1.0 - Square()).SquareRoot()).Log();
        public Complex ATan() => I / 2.0 * ((1.0 - I * this).Log() - (1.0 + I * this).Log());
    }
}
