// Stand-in for the host SDK: a data tree's branch by index, as the indexed DataList property.
namespace Grasshopper.Kernel.Data
{
    public partial class GH_Structure<T>
    {
        public System.Collections.Generic.List<T> get_DataList(int index) => get_Branch(index);
    }
}
