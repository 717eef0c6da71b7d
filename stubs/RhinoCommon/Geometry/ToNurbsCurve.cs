// Stand-in for the geometry library: NURBS forms of the value curves (line, arc, circle, ellipse).
namespace Rhino.Geometry
{
    public partial struct Line { public NurbsCurve ToNurbsCurve() => NurbsCurve.CreateFromLine(this); }
    public partial struct Arc { public NurbsCurve ToNurbsCurve() => NurbsCurve.CreateFromArc(this); }
    public partial struct Circle { public NurbsCurve ToNurbsCurve() => NurbsCurve.CreateFromCircle(this); }
    public partial struct Ellipse
    {
        // The circle of the first radius, scaled along the plane's Y axis to the second.
        public NurbsCurve ToNurbsCurve()
        {
            var c = NurbsCurve.CreateFromCircle(new Circle(Plane, Radius1));
            c.Transform(Transform.Scale(Plane, 1, Radius2 / Radius1, 1));
            return c;
        }
    }
}
