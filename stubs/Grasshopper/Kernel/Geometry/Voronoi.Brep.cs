// Stand-in for the host SDK: 3D Voronoi cells as Breps of their planar facets.
using System.Linq;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Geometry.Voronoi
{
    public partial class Cell3
    {
        // one planar face per facet; facets that meet share their edges, so a whole cell is a closed solid
        public Brep ToBrep()
        {
            var b = new Brep();
            foreach (var f in Facets)
                foreach (var face in Brep.CreatePlanarBreps(new PolylineCurve(f.Points.Concat(new[] { f.Points[0] })), 1e-6) ?? new Brep[0]) b.Append(face);
            return b.Faces.Count == 0 ? null : b;
        }
    }
}
