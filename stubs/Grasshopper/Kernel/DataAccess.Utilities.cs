// Stand-in for the host SDK: null-reference helpers of the data access, and the document tolerance.
using System.Collections.Generic;
using System.Linq;

namespace Grasshopper.Kernel
{
    public static partial class GH_DataAccessUtil
    {
        public static List<T> Util_RemoveNullRefs<T>(this IGH_DataAccess da, List<T> list) => list.Where(x => x != null).ToList();
        public static int Util_CountNullRefs<T>(this IGH_DataAccess da, List<T> list) => list.Count(x => x == null);
        public static int Util_CountNonNullRefs<T>(this IGH_DataAccess da, List<T> list) => list.Count(x => x != null);
    }

    public abstract partial class GH_Component
    {
        // the absolute tolerance of the (stand-in) document
        public static double DocumentTolerance() => 0.01;
    }
}

namespace Grasshopper.Kernel.Data
{
    public partial class GH_Path
    {
        public int Dimension(int index) => this[index];
    }
}
