// Stand-in for the host SDK: geometry shown in the viewports while the user picks more.
using System.Collections.Generic;
using Rhino.Geometry;

namespace Grasshopper.Kernel
{
    public partial class GH_PreviewUtil : System.IDisposable
    {
        public List<Brep> Breps { get; } = new List<Brep>();
        public void AddBrep(Brep brep) { if (brep != null) Breps.Add(brep); }
        public void Clear() => Breps.Clear();
        public void Dispose() => Clear();
    }
}
