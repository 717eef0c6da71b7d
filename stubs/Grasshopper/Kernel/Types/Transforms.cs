// Stand-in for the host SDK's transform pieces (Grasshopper.Kernel.Types.Transforms): each piece knows its matrix.
using Rhino.Geometry;
using XForm = Rhino.Geometry.Transform;

namespace Grasshopper.Kernel.Types.Transforms
{
    public partial interface ITransform
    {
        XForm ToMatrix();
        ITransform Duplicate();
    }

    public partial class Generic : ITransform
    {
        public Generic(XForm xform) { Matrix = xform; }
        public XForm Matrix { get; set; }
        public XForm ToMatrix() => Matrix;
        public ITransform Duplicate() => new Generic(Matrix);
        public override string ToString() => "Generic";
    }

    public partial class Identity : ITransform
    {
        public XForm ToMatrix() => XForm.Identity;
        public ITransform Duplicate() => new Identity();
        public override string ToString() => "Identity";
    }

    public partial class Translation : ITransform
    {
        public Translation(Vector3d motion) { Motion = motion; }
        public Vector3d Motion { get; set; }
        public XForm ToMatrix() => XForm.Translation(Motion);
        public ITransform Duplicate() => new Translation(Motion);
        public override string ToString() => "Translation";
    }

    public partial class Rotation : ITransform
    {
        XForm _m;
        Rotation(XForm m) { _m = m; }
        public Rotation(Point3d center, Vector3d axis, double angle) { _m = XForm.Rotation(angle, axis, center); }
        public Rotation(Point3d center, Vector3d from, Vector3d to) { _m = XForm.Rotation(from, to, center); }
        public XForm ToMatrix() => _m;
        public ITransform Duplicate() => new Rotation(_m);
        public override string ToString() => "Rotation";
    }

    public partial class Scale : ITransform
    {
        public Scale(Plane plane, double x, double y, double z) { Plane = plane; X = x; Y = y; Z = z; }
        public Scale(Plane plane, double factor) : this(plane, factor, factor, factor) { }
        public Scale(Point3d center, double factor) : this(new Plane(center, Vector3d.XAxis, Vector3d.YAxis), factor) { }
        public Plane Plane { get; set; }
        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }
        public XForm ToMatrix() => XForm.Scale(Plane, X, Y, Z);
        public ITransform Duplicate() => new Scale(Plane, X, Y, Z);
        public override string ToString() => "Scale";
    }

    public partial class Orientation : ITransform
    {
        public Orientation(Plane a, Plane b) { A = a; B = b; }
        public Plane A { get; set; }
        public Plane B { get; set; }
        public XForm ToMatrix() => XForm.PlaneToPlane(A, B);
        public ITransform Duplicate() => new Orientation(A, B);
        public override string ToString() => "Orientation";
    }

    public partial class Projection : ITransform
    {
        public Projection(Plane plane) { Plane = plane; }
        public Plane Plane { get; set; }
        public XForm ToMatrix() => XForm.PlanarProjection(Plane);
        public ITransform Duplicate() => new Projection(Plane);
        public override string ToString() => "Projection";
    }
}
