// Stand-in for the host SDK: whether an object's attributes carry an input grip.
namespace Grasshopper.Kernel
{
    public partial interface IGH_Attributes
    {
        bool HasInputGrip { get; }
    }

    public abstract partial class GH_Attributes<T>
    {
        /// <summary>Floating parameters and component inputs take wires; outputs and components don't.</summary>
        public virtual bool HasInputGrip => Owner is IGH_Param p && p.Kind != GH_ParamKind.output;
    }
}
