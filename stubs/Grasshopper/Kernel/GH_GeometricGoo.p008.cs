// Stand-in for the host SDK: geometry goo bent through a space morph (a copy; null where the value can't be morphed).
using Rhino.Geometry;

namespace Grasshopper.Kernel.Types
{
    public partial interface IGH_GeometricGoo
    {
        IGH_GeometricGoo Morph(SpaceMorph xmorph);
    }

    public abstract partial class GH_GeometricGoo<T>
    {
        public virtual IGH_GeometricGoo Morph(SpaceMorph xmorph)
        {
            var dup = (GH_GeometricGoo<T>)DuplicateGeometry();
            object v = dup.m_value;
            switch (v)
            {
                case Point3d p: v = xmorph.MorphPoint(p); break;
                case Line l: v = new Line(xmorph.MorphPoint(l.From), xmorph.MorphPoint(l.To)); break;
                case Plane pl: if (!xmorph.Morph(ref pl)) return null; v = pl; break;
                case GeometryBase g: if (!xmorph.Morph(g)) return null; break;
                default: return null;
            }
            dup.m_value = (T)v;
            return dup;
        }
    }
}
