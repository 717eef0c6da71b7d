// Stand-in for the geometry library: Ellipse (plane and two radii).
using System;
namespace Rhino.Geometry
{
    [Serializable]
    public partial struct Ellipse
    {
        public Ellipse(Plane plane, double radius1, double radius2) { Plane = plane; Radius1 = radius1; Radius2 = radius2; }
        public Plane Plane { get; set; }
        public double Radius1 { get; set; }
        public double Radius2 { get; set; }
        public bool IsValid => Plane.IsValid && RhinoMath.IsValidDouble(Radius1) && RhinoMath.IsValidDouble(Radius2) && Radius1 != 0 && Radius2 != 0;
        public Point3d PointAt(double t) => Plane.PointAt(Radius1 * Math.Cos(t), Radius2 * Math.Sin(t));
    }
}
