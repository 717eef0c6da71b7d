// Stand-in for the host SDK's canvas attributes: the selection state.
namespace Grasshopper.Kernel
{
    public partial interface IGH_Attributes
    {
        bool Selected { get; set; }
    }

    public abstract partial class GH_Attributes<T>
    {
        public bool Selected { get; set; }
    }
}
