// Stand-in for the host SDK: a copy of a vector goo.
namespace Grasshopper.Kernel.Types
{
    public partial class GH_Vector
    {
        public GH_Vector DuplicateVector() => new GH_Vector(m_value);
    }
}
