// Stand-in for the host SDK's goo: type ids and proxies.
using System;

namespace Grasshopper.Kernel.Types
{
    public partial interface IGH_GooProxy { }

    public static partial class GH_TypeLib
    {
        public static readonly Guid id_string = typeof(string).GUID;
        public static readonly Guid id_gh_string = typeof(GH_String).GUID;
    }
}
