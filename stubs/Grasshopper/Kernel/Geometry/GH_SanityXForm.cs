// Stand-in for the host SDK's sanity transform: moves far-away, tiny or huge geometry near the origin at unit size and back.
using Grasshopper.Kernel.Types;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Geometry
{
    public partial class GH_SanityXForm
    {
        Transform _sane = Transform.Identity, _insane = Transform.Identity;

        /// <summary>False when the box is already sane: near the origin (within 1e4) and between 1e-2 and 1e4 across.</summary>
        public bool CreateSanityXForms(BoundingBox box)
        {
            if (!box.IsValid) return false;
            double size = box.Diagonal.Length, far = ((Vector3d)box.Center).Length;
            bool badSize = size > 1e4 || (size > 0 && size < 1e-2);
            if (far <= 1e4 && !badSize) return false;
            double s = badSize ? 1 / size : 1;
            _sane = Transform.Scale(Point3d.Origin, s) * Transform.Translation(Point3d.Origin - box.Center);
            return _sane.TryGetInverse(out _insane);
        }
        public bool MakeSane(ref IGH_GeometricGoo geometry) { geometry = geometry?.Transform(_sane); return geometry != null; }
        public bool MakeInsane(ref IGH_GeometricGoo geometry) { geometry = geometry?.Transform(_insane); return geometry != null; }
    }
}
