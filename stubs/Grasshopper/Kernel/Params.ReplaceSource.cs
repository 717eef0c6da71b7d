// Stand-in for the host SDK: swapping one source of a parameter for another in place.
namespace Grasshopper.Kernel
{
    public partial interface IGH_Param
    {
        void ReplaceSource(IGH_Param oldSource, IGH_Param newSource);
    }

    public abstract partial class GH_Param<T>
    {
        public void ReplaceSource(IGH_Param oldSource, IGH_Param newSource)
        {
            int i = _sources.IndexOf(oldSource);
            if (i < 0) return;
            RemoveSource(oldSource);
            if (_sources.Contains(newSource)) return;
            _sources.Insert(i, newSource);
            newSource.Recipients.Add(this);
        }
    }
}
