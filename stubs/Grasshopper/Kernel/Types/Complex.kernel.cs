// Stand-in for the host SDK's complex number (owner: the math types); the least the quick casts need.
namespace Grasshopper.Kernel.Types
{
    public partial struct Complex
    {
        public Complex(double real, double imaginary) { Real = real; Imaginary = imaginary; }
        public double Real { get; set; }
        public double Imaginary { get; set; }
    }
}
