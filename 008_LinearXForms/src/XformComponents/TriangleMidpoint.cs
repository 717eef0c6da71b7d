/*
 * Builds Grasshopper components that take three corner points and construct a triangle centre from
 * three lines, drawing each line until it reaches an opposite edge. AbstractTriangle reads the
 * corners and rejects missing, coincident or collinear input. It then passes the corners, the
 * edges AB, BC and CA and the triangle's plane to SolveTriangle, which each subclass overrides.
 * Subclasses clip their lines with the two Extend overloads and find the meeting point with
 * TripleMeet. TriangleCircumcentre uses perpendicular bisectors and TriangleIncentre uses angle
 * bisectors.
 */
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using Rhino;
using Rhino.Geometry;
using System;
using System.Drawing;
using XformComponents.Properties;

namespace XformComponents
{
  public abstract class AbstractTriangle : GH_Component
  {
    /// <summary>
    /// Weight for averaging the six candidate points in TripleMeet.
    /// </summary>
    const double Sixth = 1.0 / 6.0;

    protected AbstractTriangle(string name, string nickname, string description)
      : base(name, nickname, description, "数学", "Trig")
    {
    }

    public override GH_Exposure Exposure => GH_Exposure.quinary | GH_Exposure.obscure;

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddPointParameter("点A", "A", "三角形的第一个角", GH_ParamAccess.item);
      pManager.AddPointParameter("点B", "B", "三角形的第二个角", GH_ParamAccess.item);
      pManager.AddPointParameter("点C", "C", "三角形的第三个角", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      var A = Point3d.Unset;
      var B = Point3d.Unset;
      var C = Point3d.Unset;

      // A missing corner ends the solution quietly, with no outputs and no runtime message.
      if (!DA.GetData(0, ref A))
        return;

      if (!DA.GetData(1, ref B))
        return;

      if (!DA.GetData(2, ref C))
        return;

      var AB = new Line(A, B);
      var BC = new Line(B, C);
      var CA = new Line(C, A);

      // A line whose two ends coincide is invalid, so these checks end the solution when any two
      // corners are the same point.
      if (!AB.IsValid)
        return;

      if (!BC.IsValid)
        return;

      if (!CA.IsValid)
        return;

      var plane = new Plane(A, B, C);

      if (!plane.IsValid)
        return;

      // IsParallelTo returns 1 or -1 for parallel or opposite directions and 0 otherwise, so AB
      // and BC within 0.01 degrees of parallel count as collinear.
      if (AB.Direction.IsParallelTo(BC.Direction, RhinoMath.ToRadians(0.01)) != 0)
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "三角形不能共线。");
        return;
      }

      SolveTriangle(DA, A, B, C, AB, BC, CA, plane);
    }

    /// <summary>
    /// Clips a ray against whichever of two boundary lines it meets nearer its start. LineLine here
    /// treats both lines as infinite, so a hit may lie beyond the ray's end or behind its start.
    /// Distance is measured without sign. If boundary1 is not hit, the boundary0 point is used.
    /// </summary>
    protected Line Extend(Line ray, Line boundary0, Line boundary1)
    {
      double o, l0, t;
      bool hit0 = Rhino.Geometry.Intersect.Intersection.LineLine(ray, boundary0, out o, out l0);

      double l1;
      bool hit1 = Rhino.Geometry.Intersect.Intersection.LineLine(ray, boundary1, out t, out l1);

      var boundary0Intersection = ray.PointAt(o);
      var boundary1Intersection = ray.PointAt(t);
      var ro = ray.From.DistanceTo(boundary0Intersection);
      var ot = ray.From.DistanceTo(boundary1Intersection);

      if (!hit1 || hit0 && ro < ot)
        return new Line(ray.From, boundary0Intersection);

      return new Line(ray.From, boundary1Intersection);
    }

    /// <summary>
    /// Single-boundary version: moves the ray's end to where its infinite extension crosses the
    /// boundary's infinite line, keeping the start.
    /// </summary>
    protected Line Extend(Line ray, Line boundary)
    {
      double l0, l1;
      Rhino.Geometry.Intersect.Intersection.LineLine(ray, boundary, out l0, out l1);

      return new Line(ray.From, ray.PointAt(l0));
    }

    /// <summary>
    /// Averages both closest points for each of the three line pairs. When the lines truly meet at
    /// one point, all six points coincide and the result is that point. When rounding keeps them
    /// slightly apart, it is the mean of the near-misses.
    /// </summary>
    protected Point3d TripleMeet(Line l0, Line l1, Line l2)
    {
      double a, b;

      Rhino.Geometry.Intersect.Intersection.LineLine(l0, l1, out a, out b);
      var p0a = l0.PointAt(a);
      var p1a = l1.PointAt(b);

      Rhino.Geometry.Intersect.Intersection.LineLine(l1, l2, out a, out b);
      var p1b = l1.PointAt(a);
      var p2a = l2.PointAt(b);

      Rhino.Geometry.Intersect.Intersection.LineLine(l2, l0, out a, out b);
      var p2b = l2.PointAt(a);
      var p0b = l0.PointAt(b);

      return
      (
        Sixth * p0a +
        Sixth * p1a +
        Sixth * p1b +
        Sixth * p2a +
        Sixth * p2b +
        Sixth * p0b
      );
    }

    protected abstract void SolveTriangle(IGH_DataAccess DA, Point3d A, Point3d B, Point3d C, Line AB, Line BC, Line CA, Plane plane);
  }

  public class TriangleCircumcentre : AbstractTriangle
  {
    public TriangleCircumcentre()
      : base("外心", "CCentre", "从垂直平分线生成三角形的外心。")
    {
    }

    public override Guid ComponentGuid => new Guid("{21D0767C-5340-4087-AA09-398D0E706908}");
    protected override Bitmap Icon => Resources.CircumCentre_24x24;

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddPointParameter("外心", "C", "三角形的外心点", GH_ParamAccess.item);
      pManager.AddLineParameter("AB平分线", "AB", "从AB边发出的垂直平分线", GH_ParamAccess.item);
      pManager.AddLineParameter("BC平分线", "BC", "从AB边发出的垂直平分线", GH_ParamAccess.item);
      pManager.AddLineParameter("CA平分线", "CA", "从AB边发出的垂直平分线", GH_ParamAccess.item);
    }

    protected override void SolveTriangle(IGH_DataAccess DA, Point3d A, Point3d B, Point3d C, Line AB, Line BC, Line CA, Plane plane)
    {
      // Each ray starts at an edge's midpoint and points at that edge's end. Turning it a quarter
      // turn about the plane normal makes it perpendicular to the edge, within the triangle's
      // plane.
      var perp0 = new Line(AB.PointAt(0.5), AB.To);
      var perp1 = new Line(BC.PointAt(0.5), BC.To);
      var perp2 = new Line(CA.PointAt(0.5), CA.To);

      perp0.Transform(Transform.Rotation(RhinoMath.HalfPI, plane.ZAxis, perp0.From));
      perp1.Transform(Transform.Rotation(RhinoMath.HalfPI, plane.ZAxis, perp1.From));
      perp2.Transform(Transform.Rotation(RhinoMath.HalfPI, plane.ZAxis, perp2.From));

      // Each bisector is clipped against the two edges it did not start from, ending at whichever
      // is nearer.
      perp0 = Extend(perp0, BC, CA);
      perp1 = Extend(perp1, AB, CA);
      perp2 = Extend(perp2, AB, BC);

      DA.SetData(0, TripleMeet(perp0, perp1, perp2));
      DA.SetData(1, perp0);
      DA.SetData(2, perp1);
      DA.SetData(3, perp2);
    }
  }

  public class TriangleIncentre : AbstractTriangle
  {
    public TriangleIncentre()
      : base("内心", "ICentre", "从角平分线生成三角形的内心。")
    {
    }

    public override Guid ComponentGuid => new Guid("{C3342EA2-E181-46AA-A9B9-E438CCBFB831}");
    protected override Bitmap Icon => Resources.InCentre_24x24;

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddPointParameter("内心", "I", "三角形的内心点", GH_ParamAccess.item);
      pManager.AddLineParameter("A平分线", "A", "从角A发出的角平分线", GH_ParamAccess.item);
      pManager.AddLineParameter("B平分线", "B", "从角B发出的角平分线", GH_ParamAccess.item);
      pManager.AddLineParameter("C平分线", "C", "从角C发出的角平分线", GH_ParamAccess.item);
    }

    protected override void SolveTriangle(IGH_DataAccess DA, Point3d A, Point3d B, Point3d C, Line AB, Line BC, Line CA, Plane plane)
    {
      // Unit vectors along both edges at each corner. Their sum is the diagonal of a rhombus, so
      // it halves the angle. For A=(0,0,0), B=(1,0,0), C=(0,1,0): v0=(1,0,0), v2=(0,1,0),
      // A1=(1,1,0), which is the 45° bisector.
      var v0 = new Vector3d(B - A);
      var v1 = new Vector3d(A - B);
      var v2 = new Vector3d(C - A);
      var v3 = new Vector3d(A - C);
      var v4 = new Vector3d(C - B);
      var v5 = new Vector3d(B - C);

      v0.Unitize();
      v1.Unitize();
      v2.Unitize();
      v3.Unitize();
      v4.Unitize();
      v5.Unitize();

      var A1 = v0 + v2;
      var B1 = v1 + v4;
      var C1 = v3 + v5;

      // This Line constructor takes a start point and a direction, so the line runs from the
      // corner to the corner plus the bisector vector.
      var bisect0 = new Line(A, A1);
      var bisect1 = new Line(B, B1);
      var bisect2 = new Line(C, C1);

      // Each bisector runs until it meets the edge opposite its corner.
      bisect0 = Extend(bisect0, BC);
      bisect1 = Extend(bisect1, CA);
      bisect2 = Extend(bisect2, AB);

      DA.SetData(0, TripleMeet(bisect0, bisect1, bisect2));
      DA.SetData(1, bisect0);
      DA.SetData(2, bisect1);
      DA.SetData(3, bisect2);
    }
  }
}
