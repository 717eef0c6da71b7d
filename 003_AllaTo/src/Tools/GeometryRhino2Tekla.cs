/*
 * Converts Grasshopper geometry items into Tekla geometry inputs: endpoint pairs, contours,
 * polygons, polyline point lists, planes and faceted breps. Most public methods come in pairs. The
 * GH_Structure overload maps each branch to the list overload, so the result keeps one inner list
 * per branch. The brep overload instead concatenates all branches into one flat list. Contours,
 * polygons and polylines are all built from GetBoundaryPoints and differ in the flags they pass
 * and the post-processing they apply, and the class holds no state between calls.
 */
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using AllaTo.Tools;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Tekla.Structures.Catalogs;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;
using TSG = Tekla.Structures.Geometry3d;
using TSM = Tekla.Structures.Model;

namespace AllaTo.Tools
{
  internal static partial class GeometryRhino2Tekla
  {
    /// <summary>
    /// Returns one list per branch, each keeping one entry per input item, including null entries
    /// for unsupported item types.
    /// </summary>
    public static IList<IList<Tuple<Point, Point>>> GetCurveEndpoints(GH_Structure<IGH_GeometricGoo> curves)
    {
      return curves.Branches.Select(b => { return GetCurveEndpoints(b); }).ToList();
    }

    public static IList<Tuple<Point, Point>> GetCurveEndpoints(IEnumerable<IGH_GeometricGoo> curves)
    {
      return curves.Select(c => { return GetCurveEndpoints(c); }).ToList();
    }

    /// <summary>
    /// Points and planes yield a tuple whose second item is null because they give a single
    /// location; a plane contributes only its origin. Any type not tested here returns null rather
    /// than throwing.
    /// </summary>
    public static Tuple<Point, Point> GetCurveEndpoints(IGH_GeometricGoo curve)
    {
      if (curve is GH_Point)
        return new Tuple<Point, Point>(GeometryHelper.GetTeklaPoint((curve as GH_Point).Value), null);
      if (curve is GH_Line)
        return GeometryHelper.GetLineEndPoints((curve as GH_Line).Value);
      if (curve is GH_Arc)
        return GeometryHelper.GetArcEndPoints((curve as GH_Arc).Value);
      if (curve is Grasshopper.Kernel.Types.GH_Curve)
        return GeometryHelper.GetCurveEndPoints((curve as Grasshopper.Kernel.Types.GH_Curve).Value);
      if (curve is GH_Plane)
        return new Tuple<Point, Point>(GeometryHelper.GetTeklaPoint((curve as GH_Plane).Value.Origin), null);

      return null;
    }

    public static IList<IList<Contour>> GetContours(GH_Structure<IGH_GeometricGoo> boundaries, bool openLoops = true, bool orient = false, int maxVertexCount = 99)
    {
      return boundaries.Branches.Select(b => { return GetContours(b, openLoops, orient, maxVertexCount); }).ToList();
    }

    /// <summary>
    /// Returns collection of <see cref="Contour"/>
    /// </summary>
    /// <param name="orient">Vertices will be oriented if true</param>
    /// <param name="maxVertexCount">The maximal number of vertices for each contour</param>
    public static IList<Contour> GetContours(IEnumerable<IGH_GeometricGoo> boundaries, bool openLoops = true, bool orient = false, int maxVertexCount = 99)
    {
      // Boundary points are gathered with openSingleLoop and circlesAsFullPolygons both false,
      // before any orientation is applied.
      IList<IList<Point>> pointCollection = GetBoundaryPoints(boundaries, openLoops, maxVertexCount, false, false);

      if (orient)
        pointCollection = pointCollection.Select(pList => { return GeometryHelper.OrientCurve(pList, true); }).ToList();

      // Items that are already ContourPoint instances keep their own data, plain points are
      // wrapped with a null chamfer, and each point list becomes one Contour.
      return pointCollection.Select(pList => { return new Contour() { ContourPoints = new ArrayList(pList.Select(p => p is ContourPoint ? p : new ContourPoint(p, null)).ToArray()) }; }).ToList();
    }

    public static IList<IList<Polygon>> GetPolygons(GH_Structure<IGH_GeometricGoo> boundaries, bool openLoops = true, int maxVertexCount = 99)
    {
      IList<IList<Polygon>> polygonsList = new List<IList<Polygon>>();
      foreach (List<IGH_GeometricGoo> b in boundaries.Branches)
      {
        // A branch with more than one item passes true as circlesAsFullPolygons to the list
        // overload, and a branch with a single item passes false.
        bool isSingleCurve = b.Count > 1;
        polygonsList.Add(GetPolygons(b, openLoops, maxVertexCount, isSingleCurve));
      }
      return polygonsList;
    }

    /// <summary>
    /// Returns collection of <see cref="Polygon"/>
    /// </summary>
    public static IList<Polygon> GetPolygons(IEnumerable<IGH_GeometricGoo> boundaries, bool openLoops = true, int maxVertexCount = 99, bool circlesAsFullPolygons = true)
    {
      List<IGH_GeometricGoo> boundariesList = boundaries.ToList();
      bool openSingleLoop = false; // doesnt really make sense to have an open single loop with polygon, creates a line
      IList<IList<Point>> pointCollection = GetBoundaryPoints(boundariesList, openLoops, maxVertexCount, openSingleLoop, circlesAsFullPolygons);
      // Each point list becomes one Polygon whose Points array holds the points in the same order.
      return pointCollection.Select(pList => { return new Polygon() { Points = new ArrayList(pList.ToArray()) }; }).ToList();
    }

    #region Rebar & Point Load

    public static IList<IList<IList<Point>>> GetRebarRanges(GH_Structure<IGH_GeometricGoo> boundaries)
    {
      return boundaries.Branches.Select(b => { return GetRebarRanges(b); }).ToList();
    }

    public static IList<IList<IList<Point>>> GetPolyLinesForBeams(GH_Structure<IGH_GeometricGoo> boundaries, bool openLoops = false, int maxVertexCount = 99)
    {
      return boundaries.Branches.Select(b => { return GetPolyLinesForBeams(b, openLoops, maxVertexCount); }).ToList();
    }

    public static IList<IList<Point>> GetPolyLinesForBeams(IEnumerable<IGH_GeometricGoo> boundaries, bool openLoops = false, int maxVertexCount = 99)
    {
      bool openSingleLoop = true; // This is the point, to enable an open single loop for PolyBeam
      IList<IList<Point>> polyLines = GetBoundaryPoints(boundaries, openLoops, maxVertexCount, openSingleLoop, false);

      // Polyline created in Tekla by default creates a cyclic polyline, needs one more point in the center for the cycle to start
      foreach (IList<Point> polyLine in polyLines)
      {
        // Only closed lists with at least three points are adjusted, and lists typed as
        // ContourPoint lists are left unchanged.
        if (polyLine.Count > 2 && polyLine[0] == polyLine[polyLine.Count - 1] && !(polyLine is IList<ContourPoint>))
        {
          TSG.Vector v1 = new TSG.Vector(polyLine[1] - polyLine[0]);
          TSG.Vector v2 = new TSG.Vector(polyLine[polyLine.Count - 1] - polyLine[polyLine.Count - 2]);
          v1.Normalize();
          v2.Normalize();
          // The start is moved only when the first and last segments are not parallel or
          // anti-parallel. An absolute dot product of their unit vectors at or above 0.999998
          // means the two segments are collinear, so there is no corner at the start to keep.
          if (Math.Abs(v1.Dot(v2)) < .999998)
          {
            // Since the last point equals the first, this is the midpoint of the first segment,
            // which replaces the start and is appended as the new end. For the square
            // (0,0),(1,0),(1,1),(0,1),(0,0) the dot product is 0, and the list becomes
            // (0.5,0),(1,0),(1,1),(0,1),(0,0),(0.5,0).
            TSG.Point newEndPoint = polyLine[polyLine.Count - 1] + (0.5 * new TSG.Vector(polyLine[1] - polyLine[0]));
            polyLine[0] = newEndPoint;
            polyLine.Add(newEndPoint);
          }
        }
      }
      return polyLines;
    }

    public static IList<Point> GetMergedBoundaryPoints(IEnumerable<IGH_GeometricGoo> boundaries, bool openLoops = false, int maxVertexCount = 99)
    {
      bool openSingleLoop = true;
      // All loops from every item are concatenated into one point list, so the result no longer
      // shows where one loop ends and the next begins.
      return GetBoundaryPoints(boundaries, openLoops, maxVertexCount, openSingleLoop, false).SelectMany(p => { return p; }).ToList();
    }

    public static IList<IList<IList<Point>>> GetBoundaryPoints(GH_Structure<IGH_GeometricGoo> boundaries, bool openLoops = true, int maxVertexCount = 99)
    {
      // Each branch is read with openSingleLoop and circlesAsFullPolygons false, the same flags
      // GetContours uses.
      return boundaries.Branches.Select(b => { return GetBoundaryPoints(b, openLoops, maxVertexCount, false, false); }).ToList();
    }

    /// <summary>
    /// Returns an empty list when fewer than minimumDistinctPoints remain after
    /// MoreLINQ.ConsecutiveDistict. When openLoops is set, it drops a closing point that equals the
    /// first one. It then keeps only the first maxVertexCount points. For example, five points
    /// whose last repeats the first, with openLoops set and maxVertexCount 3, become the first
    /// three points.
    /// </summary>
    private static IList<Point> FilterLoosePoints(IList<Point> allPoints, bool openLoops, int maxVertexCount, int minimumDistinctPoints = 1)
    {
      List<Point> pointList = MoreLINQ.ConsecutiveDistict(allPoints).ToList();
      if (pointList.Count < minimumDistinctPoints)
        return new List<Point>();
      if (openLoops)
      {
        // The Count > 1 guard stops a lone point from being removed as its own closing duplicate.
        if (pointList.Count > 1 && pointList[0].Equals(pointList[pointList.Count - 1]))
          pointList.RemoveAt(pointList.Count - 1);
      }
      if (pointList.Count > maxVertexCount)
        return pointList.Take(maxVertexCount).ToList();
      else
        return pointList;
    }

    #endregion Rebar & Point Load

    #region Find Part

    public static List<GeometricPlane> GetPlanes(List<IGH_GeometricGoo> planes)
    {
      return planes.Select(p => { return GetPlane(p); }).ToList();
    }

    /// <summary>
    /// Builds a GeometricPlane from an origin and a normal taken from the item, and returns null
    /// for any type not handled below.
    /// </summary>
    public static GeometricPlane GetPlane(IGH_GeometricGoo planeGoo)
    {
      GeometricPlane plane = new GeometricPlane();
      if (planeGoo is GH_Point)
      {
        var point = (planeGoo as GH_Point).Value;
        plane.Origin = GeometryHelper.GetTeklaPoint(point);
        // A bare point carries no orientation, so the normal is fixed to point down the global Z
        // axis.
        plane.Normal = new Vector(0, 0, -1);
      }
      else if (planeGoo is GH_Plane)
      {
        var rhinoPlane = ((GH_Plane)planeGoo).Value;
        plane.Origin = GeometryHelper.GetTeklaPoint(rhinoPlane.Origin);
        plane.Normal = GeometryHelper.GetTeklaVector(rhinoPlane.Normal);
      }
      else if (planeGoo is GH_Line)
      {
        var line = ((GH_Line)planeGoo).Value;
        plane.Origin = GeometryHelper.GetTeklaPoint(line.From);
        // A line gives a plane through its start point that is perpendicular to the line, because
        // the line direction is used as the normal.
        plane.Normal = GeometryHelper.GetTeklaVector(line.Direction);
      }
      else if (planeGoo is GH_Curve)
      {
        var curve = ((GH_Curve)planeGoo).Value;
        plane.Origin = GeometryHelper.GetTeklaPoint(curve.PointAtStart);
        // A curve is handled like a line, using its start point and the tangent at that point as
        // the normal.
        plane.Normal = GeometryHelper.GetTeklaVector(curve.TangentAtStart);
      }
      else
      {
        plane = null;
      }

      return plane;
    }

    public static List<TSM.Plane> GetPlanes(List<GH_Plane> planes)
    {
      return planes.Select(p => { return GetPlane(p); }).ToList();
    }

    /// <summary>
    /// Unlike the GeometricPlane version, this keeps the Rhino plane's own X and Y axes rather than
    /// deriving a normal.
    /// </summary>
    public static TSM.Plane GetPlane(GH_Plane planeGoo)
    {
      var rhinoPlane = planeGoo.Value;
      return new TSM.Plane()
      {
        Origin = GeometryHelper.GetTeklaPoint(rhinoPlane.Origin),
        AxisX = GeometryHelper.GetTeklaVector(rhinoPlane.XAxis),
        AxisY = GeometryHelper.GetTeklaVector(rhinoPlane.YAxis),
      };
    }

    #endregion Find Part

    #region Brep

    public static List<FacetedBrep> GetFacetedBreps(GH_Structure<IGH_GeometricGoo> ghBreps, out List<string> warnings, MeshingParametersEx meshingParameters = null)
    {
      List<FacetedBrep> fBreps = new List<FacetedBrep>();
      warnings = new List<string>();
      // Breps from all branches are appended to one flat list, and warnings are appended in the
      // same order so the two lists stay index-aligned.
      foreach (List<IGH_GeometricGoo> ghBrep in ghBreps.Branches)
      {
        fBreps.AddRange(GetFacetedBreps(ghBrep, out List<string> w, meshingParameters));
        warnings.AddRange(w);
      }
      return fBreps;
    }

    public static List<FacetedBrep> GetFacetedBreps(IList<IGH_GeometricGoo> ghBreps, out List<string> warnings, MeshingParametersEx meshingParameters = null)
    {
      List<FacetedBrep> fBreps = new List<FacetedBrep>();
      warnings = new List<string>();
      foreach (IGH_GeometricGoo ghBrep in ghBreps)
      {
        // One warning string is added per item, so warnings has the same count and order as the
        // returned breps.
        fBreps.Add(GetFacetedBrep(ghBrep, out string w, meshingParameters));
        warnings.Add(w);
      }
      return fBreps;
    }

    #endregion Brep

    #region Control Geometry

    public static IList<GeometryHelper.ControlObjectInput> GetControlObjectInput(GH_Structure<IGH_GeometricGoo> geometries, int maxVertexCount = 99)
    {
      // Maps each branch to one ControlObjectInput through the per-branch overload, using the same
      // vertex limit.
      return geometries.Branches.Select(b => { return GetControlObjectInput(b, maxVertexCount); }).ToList();
    }

    #endregion Control Geometry

    public static IList<List<ICurve>> GetLoftedPlateInput(GH_Structure<IGH_GeometricGoo> geometries, int maxVertexCount = 99)
    {
      // Produces one curve list per branch through the per-branch overload, passing the vertex
      // limit unchanged.
      return geometries.Branches.Select(b => { return GetLoftedPlateInput(b, maxVertexCount); }).ToList();
    }
  }
}
