// Stand-in for the host SDK: a parameter's own cast, tried before the goo type's CastFrom.
namespace Grasshopper.Kernel
{
    public abstract partial class GH_Param<T>
    {
        /// <summary>A parameter may convert incoming data itself; null leaves it to the goo type.</summary>
        protected virtual T PreferredCast(object data) => null;
    }
}
