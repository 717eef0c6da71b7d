// Stand-in for the host SDK: complex number functions (principal branches).
using System;

namespace Grasshopper.Kernel.Types
{
    public partial struct Complex
    {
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
