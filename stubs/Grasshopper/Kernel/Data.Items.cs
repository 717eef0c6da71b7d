// Stand-in for the host SDK: items of a data tree by the names its Visual Basic callers use.
using System.Linq;

namespace Grasshopper.Kernel.Data
{
    public partial class GH_Structure<T>
    {
        public T DataItem(int index) => AllData(false).ElementAt(index);
        public T FirstItem(bool skipNulls) => get_FirstItem(skipNulls);
    }
}
