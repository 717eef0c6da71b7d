// Stand-in for the host SDK: components that take the text typed after their name on the canvas.
namespace Grasshopper.Kernel
{
    public partial interface IGH_InitCodeAware
    {
        void SetInitCode(string code);
    }
}
