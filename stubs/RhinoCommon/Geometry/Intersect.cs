// Stand-in for the geometry library: intersections of lines, planes, circles and spheres.
using System;
namespace Rhino.Geometry.Intersect
{
    public enum LineCircleIntersection { None = 0, Single = 1, Multiple = 2 }
    public enum LineSphereIntersection { None = 0, Single = 1, Multiple = 2 }
    public enum PlaneSphereIntersection { None = 0, Point = 1, Circle = 2 }

    public static partial class Intersection
    {
        public static bool LineLine(Line lineA, Line lineB, out double a, out double b)
        {
            // parameters of the closest points of the two infinite lines
            a = b = 0;
            Vector3d u = lineA.Direction, v = lineB.Direction, w = lineA.From - lineB.From;
            double uu = u * u, uv = u * v, vv = v * v, uw = u * w, vw = v * w, d = uu * vv - uv * uv;
            if (uu <= 0 || vv <= 0 || d <= RhinoMath.ZeroTolerance * uu * vv) return false;
            a = (uv * vw - vv * uw) / d; b = (uu * vw - uv * uw) / d;
            return true;
        }
        public static bool LineLine(Line lineA, Line lineB, out double a, out double b, double tolerance, bool finiteSegments)
        {
            if (!LineLine(lineA, lineB, out a, out b)) return false;
            if (finiteSegments)
            {
                a = RhinoMath.Clamp(a, 0, 1); b = RhinoMath.Clamp(b, 0, 1);
                // clamp one, then refit the other to the clamped point
                b = RhinoMath.Clamp(lineB.ClosestParameter(lineA.PointAt(a)), 0, 1);
                a = RhinoMath.Clamp(lineA.ClosestParameter(lineB.PointAt(b)), 0, 1);
            }
            return tolerance <= 0 || lineA.PointAt(a).DistanceTo(lineB.PointAt(b)) <= tolerance;
        }
        public static bool LinePlane(Line line, Plane plane, out double lineParameter)
        {
            lineParameter = RhinoMath.UnsetValue;
            double d0 = plane.DistanceTo(line.From), d1 = plane.DistanceTo(line.To), den = d0 - d1;
            if (Math.Abs(den) <= RhinoMath.ZeroTolerance * Math.Max(1.0, line.Length)) return false;
            lineParameter = d0 / den; return true;
        }
        public static bool PlanePlane(Plane planeA, Plane planeB, out Line intersectionLine)
        {
            intersectionLine = Line.Unset;
            var dir = Vector3d.CrossProduct(planeA.ZAxis, planeB.ZAxis);
            if (dir.Length <= RhinoMath.SqrtEpsilon) return false;
            // third plane through A's origin normal to the line gives a point on it
            if (!PlanePlanePlane(planeA, planeB, new Plane(planeA.Origin, dir), out Point3d p)) return false;
            dir.Unitize(); intersectionLine = new Line(p, p + dir); return true;
        }
        public static bool PlanePlanePlane(Plane planeA, Plane planeB, Plane planeC, out Point3d intersectionPoint)
        {
            intersectionPoint = Point3d.Unset;
            Vector3d n1 = planeA.ZAxis, n2 = planeB.ZAxis, n3 = planeC.ZAxis;
            double d1 = n1 * (Vector3d)planeA.Origin, d2 = n2 * (Vector3d)planeB.Origin, d3 = n3 * (Vector3d)planeC.Origin;
            double det = n1 * Vector3d.CrossProduct(n2, n3);
            if (Math.Abs(det) <= RhinoMath.ZeroTolerance) return false;
            intersectionPoint = (Point3d)((d1 * Vector3d.CrossProduct(n2, n3) + d2 * Vector3d.CrossProduct(n3, n1) + d3 * Vector3d.CrossProduct(n1, n2)) / det);
            return true;
        }
        public static LineSphereIntersection LineSphere(Line line, Sphere sphere, out Point3d intersectionPoint1, out Point3d intersectionPoint2)
        {
            intersectionPoint1 = intersectionPoint2 = Point3d.Unset;
            var d = line.Direction; var f = line.From - sphere.Center;
            double a = d * d, b = 2 * (f * d), c = f * f - sphere.Radius * sphere.Radius;
            if (a <= 0) return LineSphereIntersection.None;
            double disc = b * b - 4 * a * c;
            if (disc < 0)
            {
                // a miss within tolerance still touches at the closest point
                var cp = line.ClosestPoint(sphere.Center, false);
                if (Math.Abs(cp.DistanceTo(sphere.Center) - sphere.Radius) > RhinoMath.ZeroTolerance) return LineSphereIntersection.None;
                intersectionPoint1 = intersectionPoint2 = cp; return LineSphereIntersection.Single;
            }
            if (disc == 0) { intersectionPoint1 = intersectionPoint2 = line.PointAt(-b / (2 * a)); return LineSphereIntersection.Single; }
            double s = Math.Sqrt(disc);
            intersectionPoint1 = line.PointAt((-b - s) / (2 * a)); intersectionPoint2 = line.PointAt((-b + s) / (2 * a));
            return LineSphereIntersection.Multiple;
        }
        public static LineCircleIntersection LineCircle(Line line, Circle circle, out double t1, out Point3d point1, out double t2, out Point3d point2)
        {
            // intersect with the circle's sphere, keep points on the circle
            t1 = t2 = RhinoMath.UnsetValue; point1 = point2 = Point3d.Unset;
            var r = LineSphere(line, new Sphere(circle.Center, circle.Radius), out Point3d a, out Point3d b);
            if (r == LineSphereIntersection.None) return LineCircleIntersection.None;
            double tol = RhinoMath.SqrtEpsilon * Math.Max(1.0, circle.Radius);
            bool okA = Math.Abs(circle.Plane.DistanceTo(a)) <= tol, okB = r == LineSphereIntersection.Multiple && Math.Abs(circle.Plane.DistanceTo(b)) <= tol;
            if (!okA && okB) { a = b; okA = true; okB = false; }
            if (!okA) return LineCircleIntersection.None;
            point1 = a; t1 = line.ClosestParameter(a);
            if (!okB) { point2 = point1; t2 = t1; return LineCircleIntersection.Single; }
            point2 = b; t2 = line.ClosestParameter(b); return LineCircleIntersection.Multiple;
        }
        public static PlaneSphereIntersection PlaneSphere(Plane plane, Sphere sphere, out Circle intersectionCircle)
        {
            intersectionCircle = Circle.Unset;
            double d = plane.DistanceTo(sphere.Center), r = sphere.Radius;
            if (Math.Abs(d) > r + RhinoMath.ZeroTolerance) return PlaneSphereIntersection.None;
            var c = sphere.Center - plane.ZAxis * d; var p = plane; p.Origin = c;
            double cr = Math.Sqrt(Math.Max(0, r * r - d * d));
            intersectionCircle = new Circle(p, cr);
            return cr <= RhinoMath.ZeroTolerance ? PlaneSphereIntersection.Point : PlaneSphereIntersection.Circle;
        }
    }
}
