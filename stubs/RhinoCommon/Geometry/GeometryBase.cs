// Stand-in for the geometry library: GeometryBase, the root of the freeform geometry types.
using System;
namespace Rhino.Geometry
{
    public abstract partial class GeometryBase : IDisposable
    {
        public virtual bool IsValid => true;
        public bool IsValidWithLog(out string log) { bool ok = IsValid; log = ok ? "" : "invalid geometry"; return ok; }
        public abstract BoundingBox GetBoundingBox(bool accurate);
        public BoundingBox GetBoundingBox(Transform xform) { var g = Duplicate(); g.Transform(xform); return g.GetBoundingBox(true); }
        // the box in the plane's own coordinates
        public BoundingBox GetBoundingBox(Plane plane) => GetBoundingBox(Geometry.Transform.ChangeBasis(Plane.WorldXY, plane));
        public abstract bool Transform(Transform xform);
        public bool Translate(Vector3d translationVector) => Transform(Geometry.Transform.Translation(translationVector));
        public bool Translate(double x, double y, double z) => Translate(new Vector3d(x, y, z));
        public bool Rotate(double angleRadians, Vector3d rotationAxis, Point3d rotationCenter) => Transform(Geometry.Transform.Rotation(angleRadians, rotationAxis, rotationCenter));
        public bool Scale(double scaleFactor) => Transform(Geometry.Transform.Scale(Point3d.Origin, scaleFactor));
        public abstract GeometryBase Duplicate();
        public GeometryBase DuplicateShallow() => Duplicate();
        /// <summary>
        /// Releases nothing in this stub, unlike RhinoCommon, where Dispose frees the native
        /// geometry object behind the managed one.
        /// </summary>
        public void Dispose() { }
    }
}
