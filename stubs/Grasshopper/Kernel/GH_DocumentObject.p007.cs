// Stand-in for the host SDK: search keywords of a document object.
using System.Collections.Generic;

namespace Grasshopper.Kernel
{
    public abstract partial class GH_DocumentObject
    {
        public virtual IEnumerable<string> Keywords => null;
    }
}
