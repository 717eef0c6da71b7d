// Stand-in for the geometry library: curve operations onto Breps and surfaces, which are kernel work.
namespace Rhino.Geometry
{
    public abstract partial class Curve
    {
        // projecting and pulling to Breps and offsetting on surfaces would outgrow their callers: they fail as the kernel does
        public static Curve[] ProjectToBrep(Curve curve, Brep brep, Vector3d direction, double tolerance) => new Curve[0];
        public static Curve[] PullToBrepFace(Curve curve, BrepFace face, double tolerance) => new Curve[0];
        public Curve[] OffsetOnSurface(BrepFace face, double distance, double fittingTolerance) => null;
    }
}
