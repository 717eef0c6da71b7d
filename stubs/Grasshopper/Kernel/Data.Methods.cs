// Stand-in for the host SDK's data trees: branch and path access by method name (as Visual Basic
// callers write it).
using System.Collections;
using System.Collections.Generic;

namespace Grasshopper.Kernel.Data
{
    public partial interface IGH_Structure
    {
        IList Branch(int index);
        IList Branch(GH_Path path);
        GH_Path Path(int index);
    }

    public partial class GH_Structure<T>
    {
        public List<T> Branch(int index) => get_Branch(index);
        public List<T> Branch(GH_Path path) => get_Branch(path);
        public GH_Path Path(int index) => get_Path(index);
        IList IGH_Structure.Branch(int index) => get_Branch(index);
        IList IGH_Structure.Branch(GH_Path path) => get_Branch(path);
    }
}
