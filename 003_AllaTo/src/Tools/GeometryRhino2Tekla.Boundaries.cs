using System.Collections.Generic;
using System.Linq;
using Grasshopper.Kernel.Types;
using Tekla.Structures.Geometry3d;
using RG = Rhino.Geometry;
using Point = Tekla.Structures.Geometry3d.Point;

namespace AllaTo.Tools
{
  /// <summary>
  /// The other half of the conversions: input geometry to model points, loops, breps, control
  /// objects and lofted-plate curves.
  /// </summary>
  internal static partial class GeometryRhino2Tekla
  {
    /// <summary>
    /// One point loop per curve, line, circle, arc, rectangle or brep face; points given one by one
    /// join into a single loop. Loops with too few distinct points (one where a single open loop is
    /// allowed, else three) are dropped.
    /// </summary>
    public static IList<IList<Point>> GetBoundaryPoints(IEnumerable<IGH_GeometricGoo> boundaries, bool openLoops, int maxVertexCount, bool openSingleLoop, bool circlesAsFullPolygons)
    {
      var loops = new List<IList<Point>>();
      var loosePoints = new List<Point>();
      foreach (var goo in boundaries ?? Enumerable.Empty<IGH_GeometricGoo>())
      {
        switch (goo)
        {
          case GH_Point p: loosePoints.Add(GeometryHelper.GetTeklaPoint(p.Value)); break;
          case GH_Line l: loops.Add(GeometryHelper.GetLineVertices(l.Value)); break;
          case GH_Circle c: loops.Add(GeometryHelper.GetCircleVertices(c.Value, openLoops, maxVertexCount, circlesAsFullPolygons)); break;
          case GH_Arc a: loops.Add(GeometryHelper.GetArcVertices(a.Value, maxVertexCount, circlesAsFullPolygons)); break;
          case GH_Rectangle r: loops.Add(GeometryHelper.GetRectangleVertices(r.Value, openLoops)); break;
          case GH_Curve cv: loops.Add(GeometryHelper.GetCurveVertices(cv.Value, openLoops, maxVertexCount, circlesAsFullPolygons)); break;
          case GH_Brep b: loops.AddRange(GeometryHelper.GetBrepVertices(b.Value, openLoops, maxVertexCount)); break;
        }
      }
      if (loosePoints.Count > 0) loops.Add(loosePoints);
      int minimum = openSingleLoop ? 1 : 3;
      return loops.Select(l => FilterLoosePoints(l, openLoops, maxVertexCount, minimum)).Where(l => l.Count > 0).ToList();
    }

    /// <summary>A range per item: its points from start to end (points given one by one make one range).</summary>
    public static IList<IList<Point>> GetRebarRanges(IEnumerable<IGH_GeometricGoo> boundaries) =>
      GetBoundaryPoints(boundaries, false, 99, true, false);

    /// <summary>A faceted brep from a brep, mesh, box or subdivision surface; anything else gives null and a warning.</summary>
    public static FacetedBrep GetFacetedBrep(IGH_GeometricGoo goo, out string warning, MeshingParametersEx meshingParameters)
    {
      warning = null;
      switch (goo)
      {
        case GH_Brep b: return GeometryHelper.GetTeklaFacetedBrep(b.Value, out warning, meshingParameters);
        case GH_Mesh m: return GeometryHelper.GetTeklaFacetedBrep(m.Value, out warning);
        case GH_Box x: return GeometryHelper.GetTeklaFacetedBrep(x.Value, out warning);
        case null: warning = "The geometry is null."; return null;
      }
      var value = goo.ScriptVariable();
      if (value != null && value.GetType().Name == "SubD") return GeometryHelper.GetTeklaFacetedBrepFromSubD(value, out warning, meshingParameters);
      warning = "Geometry of type " + goo.TypeName + " can't be turned into a solid.";
      return null;
    }

    /// <summary>Sorts the geometry into the kinds of construction object it makes.</summary>
    public static GeometryHelper.ControlObjectInput GetControlObjectInput(IEnumerable<IGH_GeometricGoo> geometries, int maxVertexCount = 99)
    {
      var input = new GeometryHelper.ControlObjectInput();
      foreach (var goo in geometries ?? Enumerable.Empty<IGH_GeometricGoo>())
      {
        switch (goo)
        {
          case GH_Point p: input.Points.Add(GeometryHelper.GetTeklaPoint(p.Value)); break;
          case GH_Line l: input.Lines.Add(GeometryHelper.GetTeklaLine(l.Value)); break;
          case GH_Circle c: input.Circles.Add(GeometryHelper.GetTeklaCircle(c.Value)); break;
          case GH_Arc a: input.Arcs.Add(GeometryHelper.GetTeklaArc(a.Value)); break;
          case GH_Plane pl: input.Planes.Add(GeometryHelper.GetTeklaPlane(pl.Value)); break;
          case GH_Rectangle r: input.Planes.Add(GeometryHelper.GetTeklaPlane(r.Value)); break;
          case GH_Curve cv:
            var curve = cv.Value;
            if (curve.TryGetCircle(out RG.Circle circle, 0)) input.Circles.Add(GeometryHelper.GetTeklaCircle(circle));
            else if (curve.TryGetArc(out RG.Arc arc, 0)) input.Arcs.Add(GeometryHelper.GetTeklaArc(arc));
            else if (curve.IsLinear()) input.Lines.Add(new LineSegment(GeometryHelper.GetTeklaPoint(curve.PointAtStart), GeometryHelper.GetTeklaPoint(curve.PointAtEnd)));
            else input.Polycurves.Add(GeometryHelper.GetTeklaPolyCurve(curve as RG.PolyCurve ?? Joined(curve), maxVertexCount));
            break;
        }
      }
      return input;
    }

    static RG.PolyCurve Joined(RG.Curve curve)
    {
      var poly = new RG.PolyCurve();
      poly.Append(curve);
      return poly;
    }

    /// <summary>The base curves of a lofted plate: lines, arcs, and polycurves for the rest.</summary>
    public static List<ICurve> GetLoftedPlateInput(IEnumerable<IGH_GeometricGoo> geometries, int maxVertexCount = 99)
    {
      var curves = new List<ICurve>();
      foreach (var goo in geometries ?? Enumerable.Empty<IGH_GeometricGoo>())
      {
        switch (goo)
        {
          case GH_Line l: curves.Add(GeometryHelper.GetTeklaLine(l.Value)); break;
          case GH_Arc a: curves.Add(GeometryHelper.GetTeklaArc(a.Value)); break;
          case GH_Curve cv:
            var curve = cv.Value;
            if (curve.IsLinear()) curves.Add(new LineSegment(GeometryHelper.GetTeklaPoint(curve.PointAtStart), GeometryHelper.GetTeklaPoint(curve.PointAtEnd)));
            else if (curve.TryGetArc(out RG.Arc arc, 0)) curves.Add(GeometryHelper.GetTeklaArc(arc));
            else curves.Add(GeometryHelper.GetTeklaPolyCurve(curve as RG.PolyCurve ?? Joined(curve), maxVertexCount));
            break;
        }
      }
      return curves;
    }
  }
}
