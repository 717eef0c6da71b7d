// Stand-in for the host SDK: an item of a data tree by its index across all branches.
using System.Linq;

namespace Grasshopper.Kernel.Data
{
    public partial class GH_Structure<T>
    {
        public T DataItem(int index) => AllData(false).ElementAt(index);
    }
}
