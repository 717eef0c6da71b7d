// Stand-in for the host SDK: an undo record made before a parameter's stored data changes.
namespace Grasshopper.Kernel
{
    public abstract partial class GH_PersistentParam<T>
    {
        public void RecordPersistentDataEvent(string name) => RecordUndoEvent(name);
    }
}
