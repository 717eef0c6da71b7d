// Stand-in for the host SDK: whether an object's attributes carry an input grip.
namespace Grasshopper.Kernel
{
    public partial interface IGH_Attributes
    {
        bool HasInputGrip { get; }
    }
}

