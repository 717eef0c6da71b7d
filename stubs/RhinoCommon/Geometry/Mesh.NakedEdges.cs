// Stand-in for the geometry library: the naked-edge test of a mesh.
using System.Linq;

namespace Rhino.Geometry
{
    public partial class Mesh
    {
        /// <summary>True for vertices on an edge that only one face uses.</summary>
        public bool[] GetNakedEdgePointStatus()
        {
            var naked = new bool[Vertices.Count];
            foreach (var g in Edges().GroupBy(e => e).Where(g => g.Count() == 1))
                naked[g.Key.Item1] = naked[g.Key.Item2] = true;
            return naked;
        }
    }
}
