/*
 * Converts Rhino geometry into Tekla points, contours and faceted solids. Point and vector
 * conversions copy coordinates directly. Boundary methods reduce lines, arcs, circles, ellipses,
 * rectangles and free curves to Tekla point lists, with arc segments marked by arc-point chamfers.
 * GetCurveVertices is the dispatcher that the ellipse and Brep methods reuse, and solids go
 * through a coarse mesh to become a FacetedBrep.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using RG = Rhino.Geometry;
using TG = Tekla.Structures.Geometry3d;
using TM = Tekla.Structures.Model;

namespace AllaTo.Tools
{
    internal static class Geometry
    {
        /// <summary>
        /// Upper bound on points per converted curve; resampled curves produce exactly this many
        /// before a closing duplicate is removed.
        /// </summary>
        public const int TSMaxControlPoints = 99;
        public const double TOLERANCE = 5.00;

        #region Conversions between Rhino Geometry and Tekla Geometry
        public static TG.Point GetTeklaPoint(RG.Point3d point)
        {
            return new TG.Point(point.X, point.Y, point.Z);
        }

        public static RG.Point3d GetRhinoPoint(TG.Point point)
        {
            return new RG.Point3d(point.X, point.Y, point.Z);
        }

        public static TG.Vector GetTeklaVector(RG.Vector3d vector)
        {
            return new TG.Vector(vector.X, vector.Y, vector.Z);
        }

        public static RG.Vector3d GetRhinoVector(TG.Vector vector)
        {
            return new RG.Vector3d(vector.X, vector.Y, vector.Z);
        }

        public static Tuple<TG.Point, TG.Point> GetLineEndPoints(RG.Line line)
        {
            return new Tuple<TG.Point, TG.Point>(GetTeklaPoint(line.From), GetTeklaPoint(line.To));
        }

        public static Tuple<TG.Point, TG.Point> GetArcEndPoints(RG.Arc arc)
        {
            return new Tuple<TG.Point, TG.Point>(GetTeklaPoint(arc.StartPoint), GetTeklaPoint(arc.EndPoint));
        }

        public static Tuple<TG.Point, TG.Point> GetCurveEndPoints(RG.Curve curve)
        {
            return new Tuple<TG.Point, TG.Point>(GetTeklaPoint(curve.PointAtStart), GetTeklaPoint(curve.PointAtEnd));
        }
        #endregion

        #region Boundaries
        public static IList<TG.Point> GetLineVertices(RG.Line line)
        {
            return new TG.Point[] { GetTeklaPoint(line.From), GetTeklaPoint(line.To) };
        }

        public static IList<TG.Point> GetArcVertices(RG.Arc arc)
        {
            // Start and end are plain contour points, and only the midpoint carries the arc-point
            // chamfer. ContourPoint derives from Point, so the array fits the return type.
            return new TM.ContourPoint[] { new TM.ContourPoint(GetTeklaPoint(arc.StartPoint), null), new TM.ContourPoint(GetTeklaPoint(arc.MidPoint), GetRoundChamfer()), new TM.ContourPoint(GetTeklaPoint(arc.EndPoint), null) };

        }

        public static IList<TG.Point> GetCircleVertices(RG.Circle circle)
        {
            // The tangent at parameter t points at angle t plus 90°, so these three points sit at
            // 0°, 120° and 240° around the center, each flagged as an arc point.
            return new TM.ContourPoint[] {
                new TM.ContourPoint(GetTeklaPoint(circle.Center + circle.Radius * circle.TangentAt(Math.PI * 1.5)), GetRoundChamfer()),
                new TM.ContourPoint(GetTeklaPoint(circle.Center + circle.Radius * circle.TangentAt(Math.PI / 6)), GetRoundChamfer()),
                new TM.ContourPoint(GetTeklaPoint(circle.Center + circle.Radius * circle.TangentAt(Math.PI * 5 / 6)), GetRoundChamfer()),
            };
        }

        public static IList<TG.Point> GetEllipseVertices(RG.Ellipse ellipse)
        {
            return GetCurveVertices(ellipse.ToNurbsCurve(), TSMaxControlPoints);
        }

        public static IList<TG.Point> GetRectangleVertices(RG.Rectangle3d rectangle)
        {
            List<TG.Point> points = new List<TG.Point>();
            for (int i = 0; i < 4; i++)
            {
                points.Add(GetTeklaPoint(rectangle.Corner(i)));
            }
            return points;
        }

        public static IList<TG.Point> GetCurveVertices(RG.Curve curve, int maxControlPoints = TSMaxControlPoints)
        {
            // Checks run from most specific to most general: straight line, polyline within the
            // point cap, exact arc, exact circle, then even resampling.
            if (curve.IsLinear())
            {
                return new TG.Point[] { GetTeklaPoint(curve.PointAtStart), GetTeklaPoint(curve.PointAtEnd) };
            }

            // PolyLine
            RG.Polyline polyline;
            // A closed polyline repeats its start point; for example, a square yields five points,
            // which are trimmed to four below. Polylines above the cap go on to the later checks.
            if (curve.TryGetPolyline(out polyline) && polyline.Count <= maxControlPoints)
            {
                var curvePoints = polyline.Select(p => GetTeklaPoint(p)).ToList();
                if (curvePoints[0].Equals(curvePoints[curvePoints.Count - 1]))
                    curvePoints.RemoveAt(curvePoints.Count - 1); // remove last point
                return curvePoints;
            }

            // Arc
            RG.Arc arc;
            // Zero tolerance keeps only exact arcs and circles; near-arcs fall through to
            // resampling. A full circle also reads as an arc and is left to the circle branch.
            if (curve.TryGetArc(out arc, 0.0) && !arc.IsCircle)
            {
                return GetArcVertices(arc);
            }

            // Circle
            RG.Circle circle;
            if (curve.TryGetCircle(out circle, 0.0))
            {
                return GetCircleVertices(circle);
            }

            // Discretize
            RG.Point3d[] vertices;
            // Asking for max−1 segments with ends included gives maxControlPoints points: 98
            // segments and 99 points by default, then 98 once a closed curve's duplicate end is
            // dropped.
            curve.DivideByCount(maxControlPoints - 1, true, out vertices);

            var points = vertices.Select(p => GetTeklaPoint(p)).ToList();
            if (points[0].Equals(points[points.Count - 1]))
                points.RemoveAt(points.Count - 1); // remove last point

            return points;
        }

        public static IList<TG.Point> GetSurfaceVertices(RG.Brep surface)
        {
            // Returns vertex locations in the Brep's vertex-list order.
            return surface.Vertices.Select(v => GetTeklaPoint(v.Location)).ToList();
        }

        public static IList<List<TG.Point>> GetBrepVertices(RG.Brep brep)
        {
            var origin = GetTeklaPoint(brep.Vertices[0].Location);

            // Each face becomes one list built from its outer-loop edges in trim order; lists of
            // two or fewer points are dropped.
            return brep.Faces
                .Select(f => f.OuterLoop.Trims.SelectMany(t => GetCurveVertices(t.Edge, TSMaxControlPoints)).Select(p => p + origin).ToList())
                .Where(l => l.Count > 2)
                .ToList();
        }

        public static IList<TG.Point> OrientCurve(IList<TG.Point> curve)
        {
            // Null and lists of fewer than three points come back unchanged, since they enclose no
            // area.
            if (curve == null || curve.Count < 3) return curve;

            IList<TG.Point> orientedCurve;

            // Shoelace sum over XY coordinates, wrapping the last point to the first; a negative
            // value means clockwise. Example: square (0,0),(1,0),(1,1),(0,1) sums to 2 and is
            // kept; listed the other way it sums to −2 and is reversed.
            if (curve.Zip(curve.Skip(1).Concat(curve.Take(1)), (p1, p2) => p1.X * p2.Y - p2.X * p1.Y).Sum() < 0)
            {
                // A closed list is reversed whole; otherwise the first point stays in place and
                // only the rest are reversed, so the start point is preserved.
                if (curve.First().Equals(curve.Last()))
                    orientedCurve = curve.Reverse().ToList();
                else
                    orientedCurve = curve.Take(1).Concat(curve.Skip(1).Reverse()).ToList();
            }
            else
            {
                orientedCurve = curve;
            }

            return orientedCurve;
        }
        #endregion

        #region Solids
        public static TG.FacetedBrep GetTeklaSolidFacetedBrep(RG.Brep brep)
        {
            // Coarse meshing keeps facet counts low; the per-face meshes are joined in the
            // overload below.
            var brepMeshes = RG.Mesh.CreateFromBrep(brep, RG.MeshingParameters.Coarse);
            return GetTeklaSolidFacetedBrep(brepMeshes);

        }
        public static TG.FacetedBrep GetTeklaSolidFacetedBrep(RG.Mesh mesh)
        {
            return GetTeklaSolidFacetedBrep(new[] { mesh });
        }
        public static TG.FacetedBrep GetTeklaSolidFacetedBrep(IEnumerable<RG.Mesh> meshes)
        {
            var finalMesh = new RG.Mesh();
            foreach (var m in meshes)
            {
                finalMesh.Append(m);
            }
            // Merging coincident vertices lets separately meshed pieces share edges, so the joined
            // mesh can report itself closed; any invalid or open result returns null.
            finalMesh.Vertices.CombineIdentical(true, true);
            if (!finalMesh.IsValid || !finalMesh.IsClosed) return null;

            var vertices = finalMesh.Vertices.Select(v => new TG.Vector(v.X, v.Y, v.Z)).ToArray();

            // Faces keep their own vertex count: triangles as three indices, quads as four.
            var faceIndices = finalMesh.Faces.Select(f => f.IsTriangle ? new int[] { f.A, f.B, f.C } : new int[] { f.A, f.B, f.C, f.D }).ToArray();

            var facets = new Dictionary<int, int[][]>();

            return new TG.FacetedBrep(vertices, faceIndices, facets);
        }
        #endregion

        private static TM.Chamfer GetRoundChamfer()
        {
            return new TM.Chamfer() { Type = TM.Chamfer.ChamferTypeEnum.CHAMFER_ARC_POINT };
        }
    }
}
