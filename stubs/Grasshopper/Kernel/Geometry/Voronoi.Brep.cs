// Stand-in for the host SDK: 3D Voronoi cells as Breps of their planar facets.
using System.Linq;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Geometry.Voronoi
{
    public partial class Cell3
    {
        // one planar face per facet, joined
        public Brep ToBrep()
        {
            var loops = Facets.Select(f => (Curve)new PolylineCurve(f.Points.Concat(new[] { f.Points[0] }))).ToList();
            var faces = Brep.CreatePlanarBreps(loops, 1e-6);
            if (faces == null || faces.Length == 0) return null;
            var joined = Brep.JoinBreps(faces, 1e-6);
            return joined == null || joined.Length == 0 ? null : joined[0];
        }
    }
}
