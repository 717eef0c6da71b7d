/*
 * Converts geometry between Rhino and Tekla Structures, multiplying every Rhino coordinate by a
 * shared factor that turns Rhino model units into millimetres. The static constructor computes
 * that factor from the active document. It recomputes it when a document finishes opening or app
 * settings change, and asks the active Grasshopper document for a full new solution whenever the
 * factor really changed. Point and vector converters are the base layer, and the line, polyline,
 * arc, plane and polycurve converters are built on them. Curve discretizers turn Rhino curves into
 * Tekla point lists whose ContourPoint chamfers mark arc points and hidden points. The solid code
 * turns Tekla solids into Rhino Breps or meshes, and Rhino meshes, Breps and subDs into Tekla
 * faceted Breps.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Rhino;
using Rhino.Geometry;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;
using Tekla.Structures.Solid;
using Point = Tekla.Structures.Geometry3d.Point;
using Plane = Tekla.Structures.Model.Plane;
using Arc = Tekla.Structures.Geometry3d.Arc;
using Line = Rhino.Geometry.Line;
using Brep = Rhino.Geometry.Brep;
using Mesh = Rhino.Geometry.Mesh;

namespace AllaTo.Tools
{
    /// <summary>
    /// All state is static, so every caller in the process shares one Scale. Values converted
    /// before a unit change keep the factor that was current when they were converted.
    /// </summary>
    static class GeometryHelper
    {
        /// <summary>
        /// Runs before the first use of any member, so Scale is set before any conversion. SetScale
        /// without an argument falls back to the active document, or to 1 when there is none.
        /// </summary>
        static GeometryHelper()
        {
            SetScale();
            // Any exception from subscribing is swallowed, so the class still loads with the scale
            // computed above, but later unit changes are then not picked up.
            try
            {
                RhinoDoc.EndOpenDocument += RhinoDoc_EndOpenDocument;
                Rhino.RhinoApp.AppSettingsChanged += RhinoApp_AppSettingsChanged;
            } catch { }
        }

        private static void RhinoApp_AppSettingsChanged(object sender, EventArgs e)
        {
            // Only a real change of factor triggers the Grasshopper recompute, so settings changes
            // that leave the units alone cost nothing. The null-conditional chain skips the
            // recompute when no canvas or document is open.
            if (SetScale(RhinoDoc.ActiveDoc))
                Grasshopper.Instances.ActiveCanvas?.Document?.NewSolution(true); // recompute all
        }

        private static void RhinoDoc_EndOpenDocument(object sender, DocumentOpenEventArgs e)
        {
            // Passes the opened document explicitly instead of relying on ActiveDoc.
            if (SetScale(e.Document))
                Grasshopper.Instances.ActiveCanvas?.Document?.NewSolution(true); // recompute all
        }
        /// <summary>
        /// Millimetres per Rhino model unit: multiply Rhino coordinates by it to get Tekla
        /// coordinates. It is 0 until the first SetScale call, which the static constructor makes,
        /// so the first comparison in SetScale always stores a value.
        /// </summary>
        public static double Scale { get; private set; }
        /// <summary>
        /// Reciprocal of Scale, that is Rhino units per millimetre. Fixed millimetre tolerances are
        /// multiplied by it to express them in Rhino units; with Scale 1000 (metres) it is 0.001.
        /// </summary>
        public static double InvertedScale { get; private set; }
        /// <summary>
        /// Kept in millimetres and not updated by SetScale.
        /// </summary>
        public static double TeklaGridLevelTolerance { get; private set; } = 5; // mm
        /// <summary>
        /// 0.1 mm expressed in Rhino units, used as the planarity tolerance for planar Breps and
        /// cutter planes; in a metre document it is 0.0001.
        /// </summary>
        public static double RhinoIsPlanarTolerance { get; private set; }

        /// <summary>
        /// Maps the document's unit system to millimetres per unit. It returns true only when the
        /// factor differs from the current Scale, which tells the event handlers whether to
        /// recompute. A missing document, None and any unlisted unit system all give 1, so they are
        /// handled as millimetres.
        /// </summary>
        private static bool SetScale(RhinoDoc document = null)
        {
            double scale;
            document = document ?? RhinoDoc.ActiveDoc;
            if (document == null)
            {
                scale = 1;
            }
            else
                switch (document.ModelUnitSystem)
                {
                    case UnitSystem.None:
                        scale = 1;
                        break;
                    case UnitSystem.Millimeters:
                        scale = 1;
                        break;
                    case UnitSystem.Centimeters:
                        scale = 10;
                        break;
                    case UnitSystem.Meters:
                        scale = 1000;
                        break;
                    case UnitSystem.Kilometers:
                        scale = 1000000;
                        break;
                    case UnitSystem.Mils:
                        scale = 0.0254; // mil in mm
                        break;
                    case UnitSystem.Inches:
                        scale = 25.4;
                        break;
                    case UnitSystem.Feet:
                        scale = 304.8;
                        break;
                    case UnitSystem.Miles:
                        scale = 1609344;
                        break;
                    default:
                        scale = 1;
                        break;
                }

            // An exact comparison is enough because every factor is one of the fixed literals
            // above. The three derived values are written here together, and no other shown code
            // sets them.
            if (scale != GeometryHelper.Scale)
            {
                GeometryHelper.Scale = scale;
                GeometryHelper.InvertedScale = 1 / scale;
                GeometryHelper.RhinoIsPlanarTolerance = 0.1 * InvertedScale;
                return true;
            }
            return false;
        }

        #region point/vector/line conversions
        /// <summary>
        /// Rhino to Tekla: each coordinate is multiplied by Scale, so (1, 2, 0) in a metre document
        /// becomes (1000, 2000, 0) mm.
        /// </summary>
        public static Point GetTeklaPoint(Point3d point)
        {
            return new Point(point.X * Scale, point.Y * Scale, point.Z * Scale);
        }
        /// <summary>
        /// Inverse of GetTeklaPoint, so a round trip returns the original coordinates up to
        /// floating-point rounding.
        /// </summary>
        public static Point3d GetRhinoPoint(Point point)
        {
            return new Point3d(point.X * InvertedScale, point.Y * InvertedScale, point.Z * InvertedScale);
        }
        /// <summary>
        /// Vectors are scaled like points, so their lengths change with the units. The tangent code
        /// below normalizes afterwards when only the direction is wanted.
        /// </summary>
        public static Vector GetTeklaVector(Vector3d vector)
        {
            return new Vector(vector.X * Scale, vector.Y * Scale, vector.Z * Scale);
        }
        /// <summary>
        /// Treats the point as a position vector from the origin.
        /// </summary>
        public static Vector GetTeklaVector(Point3d point)
        {
            return new Vector(point.X * Scale, point.Y * Scale, point.Z * Scale);
        }
        public static Vector3d GetRhinoVector(Tekla.Structures.Geometry3d.Vector vector)
        {
            return new Vector3d(vector.X * InvertedScale, vector.Y * InvertedScale, vector.Z * InvertedScale);
        }
        public static Vector3d GetRhinoVector(Point point)
        {
            return new Vector3d(point.X * InvertedScale, point.Y * InvertedScale, point.Z * InvertedScale);
        }

        /// <summary>
        /// Both ends go through GetTeklaPoint, so the segment is in millimetres.
        /// </summary>
        public static LineSegment GetTeklaLine(Line line)
        {
            return new LineSegment(GetTeklaPoint(line.From), GetTeklaPoint(line.To));
        }
        public static Line GetRhinoLine(LineSegment line)
        {
            return new Line(GetRhinoPoint(line.StartPoint), GetRhinoPoint(line.EndPoint));
        }
        #endregion

        #region polyline conversions
        /// <summary>
        /// Each vertex is converted in order. A closed Rhino polyline stays closed because its
        /// repeated last point is converted too.
        /// </summary>
        public static PolyLine GetTeklaPolyline(Polyline polyline)
        {
            return new PolyLine(polyline.Select(p => GetTeklaPoint(p)));
        }
        public static PolyLine GetTeklaPolyline(Rectangle3d rectangle)
        {
            return new PolyLine(rectangle.ToPolyline().Select(p => GetTeklaPoint(p)));
        }
        /// <summary>
        /// Points is an untyped list, hence the array copy and the cast. An element that is not a
        /// Point makes the cast yield null, and the conversion then throws.
        /// </summary>
        public static Polyline GetRhinoPolyline(PolyLine polyline)
        {
            return new Polyline(polyline.Points.ToArray().Select(p => GetRhinoPoint(p as Point)));
        }
        #endregion

        #region circle, arc conversions
        /// <summary>
        /// Three-point circle description in Tekla units: the centre, a rim point that fixes the
        /// radius, and a point off the centre along the normal that fixes the plane.
        /// </summary>
        public class TeklaCircle
        {
            public Point Center;
            public Point PointOnCircle;
            public Point PointOnNormal;
        }

        public static TeklaCircle GetTeklaCircle(Circle circle)
        {
            var center = circle.Center;
            var pointOnCircle = circle.PointAt(0);
            // The Rhino normal is a unit vector, so after scaling this point lies Scale
            // millimetres from the centre.
            var pointOnNormal = circle.Center + circle.Normal;
            return new TeklaCircle
            {
                Center = GetTeklaPoint(center),
                PointOnCircle = GetTeklaPoint(pointOnCircle),
                PointOnNormal = GetTeklaPoint(pointOnNormal),
            };
        }

        /// <summary>
        /// The radius is the distance from Point1 to Point2, and the circle plane is centred at
        /// Point1 with its normal along Point3 minus Point1.
        /// </summary>
        public static Circle GetRhinoCircle(ControlCircle circle)
        {
            var p1 = GetRhinoPoint(circle.Point1);
            var p2 = GetRhinoPoint(circle.Point2);
            var p3 = GetRhinoPoint(circle.Point3);
            var planeNormal = new Vector3d(p2 - p1);
            var radius = planeNormal.Length;
            var circleplane = new Rhino.Geometry.Plane(p1, new Vector3d(p3 - p1));
            return new Circle(circleplane, radius);
        }

        public static Arc GetTeklaArc(Rhino.Geometry.Arc arc)
        {
            // A full circle has coincident start and end points, which the three-point constructor
            // cannot describe, so it goes through the centre, normal and angle overload instead.
            if (arc.IsCircle)
                return GetTeklaArc(new Circle(arc));
            else
                return new Arc(GetTeklaPoint(arc.StartPoint), GetTeklaPoint(arc.EndPoint), GetTeklaPoint(arc.MidPoint));
        }

        /// <summary>
        /// Describes the circle as a 2π sweep starting at the point at parameter 0, around the
        /// scaled normal through the centre.
        /// </summary>
        public static Arc GetTeklaArc(Circle circle)
        {
            var org = circle.Center;
            var p1 = circle.PointAt(0);
            var normal = circle.Normal;
            return new Arc(GetTeklaPoint(org), GetTeklaPoint(p1), GetTeklaVector(normal), 2 * Math.PI);
        }

        public static Rhino.Geometry.Arc GetRhinoArc(Arc arc)
        {
            return new Rhino.Geometry.Arc(GetRhinoPoint(arc.StartPoint), GetRhinoPoint(arc.ArcMiddlePoint), GetRhinoPoint(arc.EndPoint));
        }
        #endregion

        #region Polycurve
        /// <summary>
        /// Flattens nested polycurves first so that Explode yields only leaf segments, then appends
        /// one Tekla piece per segment to the builder in order. Arcs stay arcs, single-segment
        /// polylines become lines, longer polylines become nested polycurves, and any other curve
        /// is approximated by at most maxVertexCount points.
        /// </summary>
        public static Polycurve GetTeklaPolyCurve(PolyCurve polyCurve, int maxVertexCount)
        {
            polyCurve.RemoveNesting();
            var builder = new PolycurveGeometryBuilder();
            foreach (var segment in polyCurve.Explode())
            {
                Rhino.Geometry.Arc arc;
                Polyline polyline;
                // The exact shapes are tried first, and approximation is used only when neither
                // test succeeds.
                if (segment.TryGetArc(out arc))
                {
                    builder.Append(GeometryHelper.GetTeklaArc(arc));
                }
                else if (segment.TryGetPolyline(out polyline))
                {
                    if (polyline.SegmentCount == 1)
                        builder.Append(GeometryHelper.GetTeklaLine(polyline.SegmentAt(0)));
                    else
                        builder.Append(new Polycurve(GeometryHelper.GetTeklaPolyline(polyline)));
                }
                else // here make it aprroximated as polyline
                {
                    // openLoops is false here, so a closed segment keeps its closing point and the
                    // approximated piece stays closed.
                    var pts = GetCurveVertices(segment, false, maxVertexCount);
                    builder.Append(new Polycurve(new PolyLine(pts)));
                }
            }
            return builder.GetPolycurve();
        }

        /// <summary>
        /// Rebuilds each Tekla segment with its Rhino counterpart and recurses into nested Tekla
        /// polycurves. Segments of any other type are skipped.
        /// </summary>
        public static PolyCurve GetRhinoPolyCurve(Polycurve polyCurve)
        {
            var rhinoPolycurve = new PolyCurve();
            foreach (var segment in polyCurve)
            {
                if (segment is Arc)
                {
                    var teklaArc = segment as Arc;
                    rhinoPolycurve.Append(new Rhino.Geometry.Arc(GetRhinoPoint(teklaArc.StartPoint), GetRhinoPoint(teklaArc.ArcMiddlePoint), GetRhinoPoint(teklaArc.EndPoint)));
                }
                else if (segment is LineSegment)
                {
                    var teklaLine = segment as LineSegment;
                    rhinoPolycurve.Append(new Line(GetRhinoPoint(teklaLine.StartPoint), GetRhinoPoint(teklaLine.EndPoint)));
                }
                else if (segment is Polycurve)
                {
                    var teklaPolycurve = segment as Polycurve;
                    rhinoPolycurve.Append(GetRhinoPolyCurve(teklaPolycurve));
                }
            }
            return rhinoPolycurve;
        }
        #endregion

        #region plane conversions
        /// <summary>
        /// Each axis component is multiplied directly by sizemm (5000 by default) instead of by
        /// Scale, so the Tekla axes come out with that length in millimetres. Only the origin is
        /// unit-converted.
        /// </summary>
        public static Plane GetTeklaPlane(Rhino.Geometry.Plane plane, double sizemm = 5000)
        {
            plane.XAxis.Unitize();
            plane.YAxis.Unitize();
            var size = sizemm;
            var xAxis = new Tekla.Structures.Geometry3d.Vector(plane.XAxis.X * size, plane.XAxis.Y * size, plane.XAxis.Z * size);
            var yAxis = new Tekla.Structures.Geometry3d.Vector(plane.YAxis.X * size, plane.YAxis.Y * size, plane.YAxis.Z * size);
            return new Plane
            {
                Origin = GetTeklaPoint(plane.Origin),
                AxisX = xAxis,
                AxisY = yAxis
            };
        }

        /// <summary>
        /// Moves the plane origin to corner 0 and stretches the unitized axes to the rectangle's
        /// width and height, so the Tekla axes span the two edges from that corner. For example, a
        /// 2 by 3 rectangle in metres gives axes of 2000 and 3000 mm. The rectangle is a copy, so
        /// the caller's rectangle keeps its own plane.
        /// </summary>
        public static Plane GetTeklaPlane(Rectangle3d rectangle)
        {
            rectangle.RecenterPlane(0);
            var org = rectangle.Plane.Origin;
            var xaxis = rectangle.Plane.XAxis;
            var yaxis = rectangle.Plane.YAxis;
            xaxis.Unitize();
            yaxis.Unitize();
            xaxis *= rectangle.Width;
            yaxis *= rectangle.Height;
            return new Plane
            {
                Origin = GetTeklaPoint(org),
                AxisX = GetTeklaVector(xaxis),
                AxisY = GetTeklaVector(yaxis),
            };
        }

        /// <summary>
        /// Uses only the origin and the normal, so the in-plane axes of the result are chosen by
        /// the Rhino Plane constructor.
        /// </summary>
        public static Rhino.Geometry.Plane GetRhinoPlane(Tekla.Structures.Geometry3d.GeometricPlane plane)
        {
            return new Rhino.Geometry.Plane(GetRhinoPoint(plane.Origin), GetRhinoVector(plane.Normal));

        }
        /// <summary>
        /// Tekla plane axes carry lengths. Only their directions shape the Rhino plane, which is
        /// built from the origin and the two axis directions.
        /// </summary>
        public static Rhino.Geometry.Plane GetRhinoPlane(Tekla.Structures.Model.Plane plane)
        {
            return new Rhino.Geometry.Plane(GetRhinoPoint(plane.Origin), GetRhinoVector(plane.AxisX), GetRhinoVector(plane.AxisY));
        }
        #endregion

        #region endpoint conversions
        /// <summary>
        /// Returns the endpoint pair as Tekla points, with Item1 as the start and Item2 as the end.
        /// </summary>
        public static Tuple<Point, Point> GetLineEndPoints(Rhino.Geometry.Line line)
        {
            return new Tuple<Point, Point>(GetTeklaPoint(line.From), GetTeklaPoint(line.To));
        }

        public static Tuple<Point, Point> GetArcEndPoints(Rhino.Geometry.Arc arc)
        {
            return new Tuple<Point, Point>(GetTeklaPoint(arc.StartPoint), GetTeklaPoint(arc.EndPoint));

        }

        /// <summary>
        /// Reads only the curve's start and end, so it works for any curve shape.
        /// </summary>
        public static Tuple<Point, Point> GetCurveEndPoints(Rhino.Geometry.Curve curve)
        {
            return new Tuple<Point, Point>(GetTeklaPoint(curve.PointAtStart), GetTeklaPoint(curve.PointAtEnd));
        }
        #endregion

        #region vertex for curve

        /// <summary>
        /// Two vertices, start first.
        /// </summary>
        public static IList<Point> GetLineVertices(Rhino.Geometry.Line line)
        {
            return new[] { GetTeklaPoint(line.From) , GetTeklaPoint(line.To) };
        }

        /// <summary>
        /// With asFullPolygons the arc is sampled at evenly spaced points including both ends,
        /// using maxVertexCount - 1 segments: 99 gives 98 segments and 99 points. Otherwise it
        /// returns start, middle and end as ContourPoints, with only the middle flagged as an arc
        /// point.
        /// </summary>
        public static IList<Point> GetArcVertices(Rhino.Geometry.Arc arc, int maxVertexCount, bool asFullPolygons)
        {
            if (asFullPolygons)
            {
                arc.ToNurbsCurve().DivideByCount(maxVertexCount - 1, true, out Rhino.Geometry.Point3d[] pts);
                return pts.Select(p => GetTeklaPoint(p)).ToList();
            }

            var p1 = new ContourPoint(GetTeklaPoint(arc.StartPoint), GetNoChamfer());
            var p2 = new ContourPoint(GetTeklaPoint(arc.MidPoint), GetArcPointChamfer(arc.Radius));
            var p3 = new ContourPoint(GetTeklaPoint(arc.EndPoint), GetNoChamfer());
            // When start and end coincide, the three points cannot define an arc, so the end is
            // moved 1 mm sideways, perpendicular to both the start-to-middle direction and the arc
            // normal.
            if (p1.Equals(p3))
            {
                var normalVector = GetTeklaVector(arc.Plane.ZAxis);
                var v = new Vector(p2 - p1).Cross(normalVector);
                v.Normalize(1);
                p3.Translate(v.X, v.Y, v.Z);
            }

            return (new[] { p1,p2,p3 });
        }
        /// <summary>
        /// The full-polygon path samples like GetArcVertices and, for closed output, appends a copy
        /// of the first sample.
        /// </summary>
        public static IList<Point> GetCircleVertices(Circle circle, bool openLoops ,int maxVertexCount, bool asFullPolygons)
        {
            if (asFullPolygons)
            {
                circle.ToNurbsCurve().DivideByCount(maxVertexCount-1, true, out Rhino.Geometry.Point3d[] pts);
                var vertices = pts.Select(p => GetTeklaPoint(p)).ToList();
                if (!openLoops)
                    vertices.Add(new Point(vertices[0]));
                return vertices; ;
            }
            // Each offset uses the unit tangent at the given parameter. That tangent points a
            // quarter turn ahead of the radius at that parameter, so the three points land at 0,
            // 120 and 240 degrees around the circle, all flagged as arc points.
            var vts = new List<ContourPoint>()
            {
                new ContourPoint(GetTeklaPoint(circle.Center + circle.Radius * circle.TangentAt(3 * Math.PI / 2)), GetArcPointChamfer(circle.Radius)),
                new ContourPoint(GetTeklaPoint(circle.Center + circle.Radius * circle.TangentAt(Math.PI / 6)), GetArcPointChamfer(circle.Radius)),
                new ContourPoint(GetTeklaPoint(circle.Center + circle.Radius * circle.TangentAt(5 * Math.PI / 6)), GetArcPointChamfer(circle.Radius)),
            };
            // Closed output repeats the first point as a new ContourPoint that shares its chamfer.
            if (!openLoops)
                vts.Add(new ContourPoint(vts[0],vts[0].Chamfer));
            return vts.ToArray();
        }
        /// <summary>
        /// Ellipses go through the generic curve path as NURBS curves, with arcs returned without
        /// tangents and circles not sampled as polygons.
        /// </summary>
        public static IList<Point> GetEllipseVertices(Ellipse ellipse, bool openLoops, int maxVertexCount = 99)
        {
            return GetCurveVertices(ellipse.ToNurbsCurve(), openLoops, maxVertexCount, false);
        }

        /// <summary>
        /// Corners 0 to 3 in the rectangle's own order. For closed output corner 0 is repeated as a
        /// new Point, so the two entries are separate objects.
        /// </summary>
        public static IList<Point> GetRectangleVertices(Rhino.Geometry.Rectangle3d rectangle, bool openLoops)
        {
            var corners = new List<Point>();
            for (int i = 0; i < 4; i++)
                corners.Add(GetTeklaPoint(rectangle.Corner(i)));
            if (!openLoops)
                corners.Add(new Point(corners[0]));
            return corners;
        }
        /// <summary>
        /// Same as GetCurveVertices except that circles and arcs come back as CurveVertex items
        /// carrying tangents and chamfers. Other curve types are unaffected by the flag.
        /// </summary>
        public static IList<Point> GetCurveVerticesAndTangents(Rhino.Geometry.Curve curve, bool openLoops, int maxVertexCount = 99, bool circlesAsFullPolygons = false)
        {
            var getArcsWithTangents = true;
            return GetCurveVertices(curve, openLoops, maxVertexCount, circlesAsFullPolygons, getArcsWithTangents);
        }

        /// <summary>
        /// Picks the most exact form it can. Circles and arcs, tested with zero tolerance, go to
        /// the circle and arc helpers. Polylines keep their own vertices or are resampled, linear
        /// curves reduce to two end points, and everything else is approximated by a polyline whose
        /// tolerance grows until it fits. openLoops trims a repeated closing point only from the
        /// polyline and approximated results; the circle, arc and linear branches return before
        /// that step.
        /// </summary>
        public static IList<Point> GetCurveVertices(Rhino.Geometry.Curve curve, bool openLoops, int maxVertexCount = 99, bool circlesAsFullPolygons = false, bool getArcsWithTangents = false)
        {
            Rhino.Geometry.Circle circle;
            Rhino.Geometry.Arc arc;
            if (curve.TryGetCircle(out circle, 0))
            {
                if (getArcsWithTangents)
                    return GetCircleVerticesAndTangents(circle);
                else
                    return GetCircleVertices(circle, openLoops, maxVertexCount, circlesAsFullPolygons);
            }
            else if (curve.TryGetArc(out arc, 0))
            {
                if (getArcsWithTangents)
                    return GetArcVerticesAndTangents(arc);
                else
                    return GetArcVertices(arc, maxVertexCount, circlesAsFullPolygons);
            }

            List<Point> pts = null;
            Rhino.Geometry.Polyline polyLine;
            if (curve.TryGetPolyline(out polyLine))
            {
                // A 5-point polyline with maxVertexCount 99 keeps its 5 points, while a 150-point
                // one is resampled into 99 points over 98 equal-length segments.
                if (polyLine.Count <= maxVertexCount)
                    pts = polyLine.Select(p => GetTeklaPoint(p)).ToList();
                else
                {
                    curve.DivideByCount(maxVertexCount - 1, true, out Rhino.Geometry.Point3d[] divPts);
                    pts = divPts.Select(p => GetTeklaPoint(p)).ToList();
                }
            }
            else if (curve.IsLinear())
            {
                // Reached only by straight curves that did not test as polylines; the result is
                // the start and end point.
                return new[] { GetTeklaPoint(curve.PointAtStart), GetTeklaPoint(curve.PointAtEnd) };
            }


            if (pts == null)
            {
                // Records each C1 break in the domain, searching again from each break found until
                // none remain.
                var discoPoints = new List<Rhino.Geometry.Point3d>();
                double disco = 0;
                var startPar = curve.Domain.T0;
                var endPar = curve.Domain.T1;
                while (curve.GetNextDiscontinuity(Rhino.Geometry.Continuity.C1_locus_continuous, startPar, endPar, out disco))
                {
                    discoPoints.Add(curve.PointAt(disco));
                    startPar = disco;
                }

                // Starts from a 0.6 mm tolerance converted to Rhino units and multiplies it by 1.6
                // each round, giving 0.6, 0.96, 1.536 mm and so on. It stops once the polyline has
                // at most maxVertexCount points or the tolerance reaches 10 m. If the cap is
                // reached first, the last, still too dense, polyline is kept.
                var tolerance = 0.6; // the polyline shaping tolerance
                tolerance *= InvertedScale; // here we need it regardless of scale
                var maxTolerarne = 10000 * InvertedScale;    // up to 10 meters          
                Rhino.Geometry.PolylineCurve approximatedCurve;
                do
                {
                    approximatedCurve = curve.ToPolyline(0, 0, 0.0, 0.0, 0.0, tolerance, 0.0, 0.0, true);
                    tolerance *= 1.6;
                }
                while (approximatedCurve.PointCount > maxVertexCount && tolerance < maxTolerarne);

                // The variable is reused as a 1 mm matching distance between polyline points and
                // the recorded breaks.
                tolerance = 1 * InvertedScale;

                // Points that are not near any recorded break become ContourPoints with the
                // hidden-edge chamfer, while points at breaks stay plain Points.
                pts = approximatedCurve.ToPolyline()
                .Select(p =>
                {
                    if (!discoPoints.Any(d => d.EpsilonEquals(p, tolerance)))
                        return new ContourPoint(GetTeklaPoint(p), GetHiddenEdge());
                    return GetTeklaPoint(p);
                }).ToList();
            }

            // Drops the repeated closing point when the first and last points are equal by
            // Point.Equals, so a closed 5-point square becomes 4 points. This expects at least one
            // point.
            if (openLoops)
            {
                if (pts[0].Equals(pts[pts.Count - 1]))
                {
                    pts.RemoveAt(pts.Count - 1);
                }
            }
            return pts;
        }

        /// <summary>
        /// Only the first face is read. A Brep without faces makes First throw.
        /// </summary>
        public static IList<Point> GetSurfaceVertices(Brep surface, bool openLoops, int maxVertexCount = 99)
        {
            var firstFace = surface.Faces.First();
            return GetFaceVertices(firstFace, openLoops, maxVertexCount);
        }

        /// <summary>
        /// Returns one vertex list per face, in face order.
        /// </summary>
        public static IList<IList<Point>> GetBrepVertices(Brep brep, bool openLoops, int maxVertexCount = 99)
        {
            return brep.Faces.Select(f => GetFaceVertices(f, openLoops, maxVertexCount)).ToList();
        }

        /// <summary>
        /// Joins the edges of the outer-loop trims, skipping trims that have no edge, and keeps the
        /// first joined curve. When the face orientation is reversed the curve is reversed too, so
        /// the point order follows the face as oriented.
        /// </summary>
        private static IList<Point> GetFaceVertices(Rhino.Geometry.BrepFace face, bool openLoops, int maxVertexCount)
        {
            var joined = Rhino.Geometry.Curve.JoinCurves(face.OuterLoop.Trims
                .Where(t => t.Edge != null)
                .Select(t => t.Edge).ToList())[0];
            if (face.OrientationIsReversed)
            {
                joined.Reverse();
            }
            return GetCurveVertices(joined, openLoops, maxVertexCount);
        }

        private static IList<Point> JoinCurves(IList<Rhino.Geometry.Curve> edges, bool openLoops)
        {
            Rhino.Geometry.Curve prevEdge = null;
            IEnumerable<Point> prevPts = null;
            var lsts = new List<IEnumerable<Point>>();
            foreach (var edge in edges)
            {
                // Each edge is discretized with open loops, so a closed edge adds no repeated
                // point of its own.
                IEnumerable<Point> currentPts = GetCurveVertices(edge, true);
                if (prevEdge != null)
                if (!edge.PointAtStart.Equals(prevEdge.PointAtEnd))
                {
                    if (edge.PointAtStart.Equals(prevEdge.PointAtStart))
                        prevPts = prevPts.Reverse();
                    else if (edge.PointAtEnd.Equals(prevEdge.PointAtEnd))
                        currentPts = currentPts.Reverse();
                    else if (edge.PointAtEnd.Equals(prevEdge.PointAtStart))
                    {
                        prevPts = prevPts.Reverse();
                        currentPts = currentPts.Reverse();
                    }
                }

                lsts.Add(currentPts);
                prevEdge = edge;
                prevPts = currentPts;

            }

            var pts = lsts.SelectMany(v => v).ConsecutiveDistictBy(p => new {P1 = p.X, P2 = p.Y, P3 = p.Z}).ToList();
            // The count check keeps the first and last comparison away from lists with a single
            // point.
            if (openLoops && pts.Count > 1)
            {
                if (pts[0].Equals(pts[pts.Count - 1]))
                {
                    pts.RemoveAt(pts.Count - 1);
                }
            }
            return pts;
        }

        /// <summary>
        /// Bundles discretization choices; the first two fields share their names with parameters
        /// of GetCurveVertices.
        /// </summary>
        public class DiscretizationOptions
        {
            public bool circlesAsFullPolygons;
            public bool getArcsWithTangents;
            public bool getArcsAsRoundedChamfers;
        }

        /// <summary>
        /// A Tekla Point that also carries the tangent and chamfer of an arc or circle sample.
        /// Because it derives from Point, it fits into the same IList&lt;Point&gt; as plain
        /// vertices.
        /// </summary>
        public class CurveVertex : Point
        {
            public Vector Tangent;
            public Chamfer Chamfer;

            public CurveVertex(Point point, Chamfer chamfer, Vector tangent = null) : base(point)
            {
                Tangent = tangent;
                this.Chamfer = chamfer;
            }
        }

        /// <summary>
        /// Returns start, middle and end with unit tangents; only the middle point is flagged as an
        /// arc point. The middle tangent is taken at the average of the start and end angles, which
        /// is the angle of MidPoint.
        /// </summary>
        public static GeometryHelper.CurveVertex[] GetArcVerticesAndTangents(Rhino.Geometry.Arc arc)
        {
            var startPoint = GetTeklaPoint(arc.StartPoint);
            var midPoint = GetTeklaPoint(arc.MidPoint);
            var endPoint = GetTeklaPoint(arc.EndPoint);
            var startTangent = GetTeklaVector(arc.TangentAt(arc.StartAngle));
            var midTangent = GetTeklaVector(arc.TangentAt(0.5 * (arc.StartAngle + arc.EndAngle)));
            var endTangent = GetTeklaVector(arc.TangentAt(arc.EndAngle));
            startTangent.Normalize();
            midTangent.Normalize();
            endTangent.Normalize();
            return new CurveVertex[]
            {
                new CurveVertex(startPoint, GetNoChamfer(), startTangent),
                new CurveVertex(midPoint, GetArcPointChamfer(arc.Radius), midTangent),
                new CurveVertex(endPoint, GetNoChamfer(), endTangent),
            };
        }

        /// <summary>
        /// Samples parameters 0, π and 2π, so the first and last points coincide up to rounding and
        /// close the loop. All three points carry the arc-point chamfer.
        /// </summary>
        public static CurveVertex[] GetCircleVerticesAndTangents(Circle circle)
        {
            var circlePntStart = GetTeklaPoint(circle.PointAt(0));
            var circlePntMid = GetTeklaPoint(circle.PointAt(Math.PI));
            var circlePntEnd = GetTeklaPoint(circle.PointAt(2 * Math.PI));
            var circleTanStart = GetTeklaVector(circle.TangentAt(0));
            var circleTanMid = GetTeklaVector(circle.TangentAt(Math.PI));
            var circleTanEnd = GetTeklaVector(circle.TangentAt(2 * Math.PI));
            circleTanStart.Normalize();
            circleTanMid.Normalize();
            circleTanEnd.Normalize();

            return new CurveVertex[]
            {
                new CurveVertex(circlePntStart, GetArcPointChamfer(circle.Radius), circleTanStart),
                new CurveVertex(circlePntMid, GetArcPointChamfer(circle.Radius),  circleTanMid),
                new CurveVertex(circlePntEnd, GetArcPointChamfer(circle.Radius), circleTanEnd),
            };
        }
        #endregion

        #region outline sorting
        /// <summary>
        /// Null input or fewer than three points come back unchanged.
        /// </summary>
        public static IList<Point> OrientCurve(IList<Point> curve, bool positive = true)
        {
            if (curve == null || curve.Count < 3)
                return curve;

            //Do area check to make sure of the curve orientation
            double area = curve.Zip(curve.Skip(1).Concat(curve.Take(1)), (p1, p2) => (p1.X * p2.Y) - (p2.X * p1.Y)).Sum();
            if ((area < 0 && positive) || (area >= 0 && !positive))
            {
                //The order was wrong, reverse the order of the points but keep startpoint identical
                if (curve.First().Equals(curve.Last()))
                    return curve.Reverse().ToList();
                return curve.Take(1).Concat(curve.Skip(1).Reverse()).ToList();
            }
            return curve;
        }

        /// <summary>
        /// Builds a Tekla plane at the Rhino origin whose X axis is horizontal (normal crossed with
        /// Z) and whose Y axis is X crossed with the normal. The axes are not normalized.
        /// </summary>
        public static Tekla.Structures.Model.Plane GetUpAlignedTeklaPlane(Rhino.Geometry.Plane plane)
        {
            var baseVec = new Vector(0.0, 0.0, 1.0);
            var normal = GetTeklaVector(plane.Normal);
            normal.Normalize();
            Vector xDir;
            Vector yDir;
            // 0.999998 is about 0.1 degree from vertical, where the cross product with Z would be
            // nearly zero, so global X and Y are used instead.
            if (Math.Abs(normal.Dot(baseVec)) > 0.999998)
            {
                xDir = new Vector(1.0, 0.0, 0.0);
                yDir = new Vector(0.0, 1.0, 0.0);
            }
            else
            {
                xDir = normal.Cross(baseVec);
                yDir = xDir.Cross(normal);
            }

            var newPlane = new Tekla.Structures.Model.Plane()
            {
                Origin = GetTeklaPoint(plane.Origin),
                AxisX = xDir,
                AxisY = yDir,
            };
            return newPlane;
        }
        #endregion

        #region solid
        /// <summary>
        /// Rebuilds each Tekla solid face as a planar Brep. The first loop of a face is its
        /// outline, and every later loop is a hole cut out by splitting with a thin extruded
        /// cutter. The faces are then appended and their naked edges joined. Null input returns
        /// null, and a face whose outline yields no planar Brep is skipped.
        /// </summary>
        public static Brep GetRhinoBrep(Solid solid)
        {
            if (solid == null)
                return null;
            var full = new Brep();
            var faceNum = solid.GetFaceEnumerator();
            while (faceNum.MoveNext())
            {
                var loopEnum = faceNum.Current.GetLoopEnumerator();
                Brep faceBrep = null;
                var isOuter = true; // if not outer then it is a hole / inner polygon
                while (loopEnum.MoveNext())
                {
                    var verticeList = new List<Point>();
                    var vertexEnumerator = loopEnum.Current.GetVertexEnumerator();
                    while (vertexEnumerator.MoveNext())
                    {
                        verticeList.Add(vertexEnumerator.Current);
                    }
                    var orientedPoints = GetClosedRhinoPolyline(verticeList);

                    if (isOuter)
                    {
                        var planarBreps = Brep.CreatePlanarBreps(new Rhino.Geometry.PolylineCurve(orientedPoints), RhinoIsPlanarTolerance);
                        if (planarBreps != null && planarBreps.Any())
                            faceBrep = planarBreps[0];
                    }
                    else if (faceBrep != null)
                    {
                        //cuter should be sthg like the orientedpoint with a little extrusion 
                        var cutterBrep = GetCutterBrep(orientedPoints);
                        // Takes the first piece of the split, or keeps the uncut face when Split
                        // returns no pieces.
                        var splitBrep = faceBrep.Split(cutterBrep, 1 * InvertedScale).FirstOrDefault();
                        faceBrep = splitBrep ?? faceBrep;
                    }
                    isOuter = false;
                }
                if (faceBrep != null)
                    full.Append(faceBrep);
            }
            full.JoinNakedEdges(0);
            return full;
        }

        /// <summary>
        /// Same face-by-face build for a FacetedBrep, whose holes are listed per face instead of as
        /// later loops.
        /// </summary>
        public static Brep GetRhinoBrep(Tekla.Structures.Geometry3d.FacetedBrep teklaBrep)
        {
            var finalBrep = new Brep();
            foreach (var face in teklaBrep.Faces)
            {
                Brep faceBrep = null;
                var planarBreps = Brep.CreatePlanarBreps(new Rhino.Geometry.PolylineCurve(GetClosedRhinoPolyline(face.Vertices)), RhinoIsPlanarTolerance);
                if (planarBreps != null && planarBreps.Any())
                    faceBrep = planarBreps[0];
                if (face.HasHoles)
                {
                    foreach (var h in face.Holes)
                    {
                        if (faceBrep != null)
                        {
                            var cutterBrep = GetCutterBrep(GetClosedRhinoPolyline(h.Vertices));
                            var splitBrep = faceBrep.Split(cutterBrep, 1 * InvertedScale).FirstOrDefault();
                            faceBrep = splitBrep ?? faceBrep;
                        }
                    }
                }
                if (faceBrep != null)
                    finalBrep.Append(faceBrep);
            }
            finalBrep.JoinNakedEdges(0);
            return finalBrep;
        }

        /// <summary>
        /// Mesh counterpart of GetRhinoBrep(Solid): outlines become meshes from closed polylines
        /// and holes are removed with CutMesh. Null input returns null.
        /// </summary>
        public static Mesh GetRhinoMesh(Solid solid)
        {
            if (solid == null)
                return null;
            var full = new Mesh();
            var faceNum = solid.GetFaceEnumerator();
            while (faceNum.MoveNext())
            {
                var loopEnum = faceNum.Current.GetLoopEnumerator();
                Mesh faceMesh = null;
                var isOuter = true; // if not outer then it is a hole / inner polygon
                while (loopEnum.MoveNext())
                {
                    var verticeList = new List<Point>();
                    var vertexEnumerator = loopEnum.Current.GetVertexEnumerator();
                    while (vertexEnumerator.MoveNext())
                    {
                        verticeList.Add(vertexEnumerator.Current);
                    }
                    var orientedPoints = GetClosedRhinoPolyline(verticeList);

                    if (isOuter)
                    {
                        faceMesh = Mesh.CreateFromClosedPolyline(new Rhino.Geometry.Polyline(orientedPoints));
                        // A 5-point closed outline is a four-sided face, so Reduce is asked for 2
                        // polygons.
                        if (faceMesh != null && orientedPoints.Count == 5)
                            faceMesh.Reduce(2, true,0, false);                       
                    }
                    else if (faceMesh != null)
                        faceMesh = CutMesh(faceMesh, orientedPoints) ?? faceMesh;

                    isOuter = false;
                }
                if (faceMesh != null)
                    full.Append(faceMesh);
            }
            return full;
        }

        /// <summary>
        /// Builds one mesh per FacetedBrep face from its outline and cuts each hole in turn,
        /// keeping the previous mesh whenever a cut returns nothing.
        /// </summary>
        public static Mesh GetRhinoMesh(Tekla.Structures.Geometry3d.FacetedBrep teklaBrep)
        {
            var full = new Mesh();
            foreach (var face in teklaBrep.Faces)
            {
                Mesh faceMesh = null;
                var orientedPoints = GetClosedRhinoPolyline(face.Vertices);

                var polyline = new Rhino.Geometry.Polyline(orientedPoints);
                faceMesh = Mesh.CreateFromClosedPolyline(polyline);
                if (polyline.Count == 5)
                    faceMesh.Reduce(2, true, 0, false);

                if (face.HasHoles)
                {
                    foreach (var h in face.Holes)
                    {
                        orientedPoints = GetClosedRhinoPolyline(h.Vertices);
                        faceMesh = CutMesh(faceMesh, orientedPoints) ?? faceMesh;
                    }
                }
                if (faceMesh != null)
                    full.Append(faceMesh);
            }
            return full;
        }

        /// <summary>
        /// Converts the points to Rhino units, closes the loop by repeating the first point when
        /// needed, then reverses the whole list. Tekla A, B, C becomes A, C, B, A. Empty input
        /// makes First throw.
        /// </summary>
        private static IList<Point3d> GetClosedRhinoPolyline(IEnumerable<Point> teklaPoints) 
        {
            var closedPoints = teklaPoints.Select(p => GetRhinoPoint(p)).ToList();
            if (closedPoints.First() != closedPoints.Last())
                closedPoints.Add(closedPoints.First());
            //orientation
            closedPoints.Reverse();
            return closedPoints;
        }

        /// <summary>
        /// Meshes the cutter Brep and splits the mesh with it. The result is the first piece, or
        /// null when the split yields none; the callers fall back to the uncut mesh in that case.
        /// </summary>
        private static Mesh CutMesh(Mesh mesh, IEnumerable<Point3d> contour)
        {
            var cutterBrep = GetCutterBrep(contour);
            var cuttersMesh = new Mesh();
            foreach (var m in Rhino.Geometry.Mesh.CreateFromBrep(cutterBrep, Rhino.Geometry.MeshingParameters.QualityRenderMesh))
                cuttersMesh.Append(m);
            mesh = mesh.Split(cuttersMesh).FirstOrDefault();
            return mesh;
        }


        /// <summary>
        /// Turns a planar contour into an open-ended slab that pierces its plane. The curve is
        /// moved 100 mm back along the plane normal and extruded 200 mm, so the original face sits
        /// at mid-thickness.
        /// </summary>
        private static Brep GetCutterBrep(IEnumerable<Point3d> points)
        {
            var c = new PolylineCurve(points);
            c.TryGetPlane(out Rhino.Geometry.Plane pln, RhinoIsPlanarTolerance);
            var normalDir = pln.ZAxis;
            normalDir.Unitize();
            normalDir = -100 * InvertedScale * normalDir;
            c.Translate(normalDir);
            var cutterCurve = Rhino.Geometry.Extrusion.Create(c, 200 * InvertedScale, false).ToBrep();

            return cutterCurve;
        }

        /// <summary>
        /// Wraps the first-face outline as a Tekla Contour. Plain Points become ContourPoints with
        /// a null chamfer, and existing ContourPoints keep their own chamfer.
        /// </summary>
        public static Contour GetFirstFaceContour(ModelObject obj)
        {
            var verts = GetFirstFaceBoundary(obj);
            var contour = new Tekla.Structures.Model.Contour 
            {
                ContourPoints = new System.Collections.ArrayList(verts.Select(p => 
                p is ContourPoint?p:
                new ContourPoint(p,null)).ToArray()),
            };
            return contour;
        }
        public static IList<Point> GetFirstFaceBoundary(ModelObject obj)
        {
            var solid = GetSolid(obj);
            return GetFirstFaceBoundary(solid);
        }
        /// <summary>
        /// Reads only the first loop of the first face, which the solid builders above treat as the
        /// outline. A null solid gives null.
        /// </summary>
        private static IList<Point> GetFirstFaceBoundary(Solid solid)
        {
            if (solid == null)
                return null;
            var verticeList = new List<Point>();
            var faceNum = solid.GetFaceEnumerator();
                faceNum.MoveNext();
                var loopEnum = faceNum.Current.GetLoopEnumerator();
                loopEnum.MoveNext();
                var vertexEnumerator = loopEnum.Current.GetVertexEnumerator();
                    while (vertexEnumerator.MoveNext())
                    {
                        verticeList.Add(vertexEnumerator.Current);
                    }
            return verticeList;
        }
        #endregion


        /// <summary>
        /// Meshes the Brep with the supplied settings or fast render settings, raises the minimum
        /// edge length to at least 3 mm, and turns on closed-object post-processing. All pieces are
        /// appended into one mesh. For a solid Brep the code tries to weld that mesh closed before
        /// conversion, and a warning is added if it stays open.
        /// </summary>
        public static FacetedBrep GetTeklaFacetedBrep(Brep brep, out string warning, MeshingParametersEx meshingParametersEx)
        {
            warning = "";
            var teklaMeshingParameters = meshingParametersEx?.MeshingParameters ?? MeshingParameters.FastRenderMesh;
            // In a metre document the 3 mm floor is 0.003 units.
            if (teklaMeshingParameters.MinimumEdgeLength < 3 * InvertedScale) teklaMeshingParameters.MinimumEdgeLength = 3 * InvertedScale;
            teklaMeshingParameters.JaggedSeams = false;
            teklaMeshingParameters.ClosedObjectPostProcess = true;
            var meshes = Rhino.Geometry.Mesh.CreateFromBrep(brep, teklaMeshingParameters );
            var mesh = new Rhino.Geometry.Mesh();
            foreach (var m in meshes)
                mesh.Append(m);
            if (brep.IsSolid && !CloseMesh(mesh))
                    warning += "This brep might not be convertible to a solid or valid item in Tekla. " +
                        "You can mesh the brep manually in Rhino prior to transfer. ";
            return GetTeklaFacetedBrepPrivate(mesh, ref warning);
        }

        /// <summary>
        /// The subD is taken as dynamic and Mesh.CreateFromSubD is found by reflection, so neither
        /// is referenced at compile time. When the method is absent the result is null with a
        /// warning. The display density defaults to 3.
        /// </summary>
        public static FacetedBrep GetTeklaFacetedBrepFromSubD(dynamic subD, out string warning, MeshingParametersEx meshingParameters)
        {
            warning = "";
            var subDDisplayDensity = meshingParameters?.SubDDisplayDensity ?? 3; //3 is highest
            Rhino.Geometry.Mesh subDMesh = null;
            var meshCreateFromSubDmethod = typeof(Rhino.Geometry.Mesh).GetMethod("CreateFromSubD", BindingFlags.Public | BindingFlags.Static);
            if (meshCreateFromSubDmethod == null)
            {
                warning += "Use Rhino 7 to create items directly from subD geometry.";
                return null;
            }
            subDMesh = (Rhino.Geometry.Mesh)meshCreateFromSubDmethod.Invoke(null,new object[] { subD, subDDisplayDensity });
            if (subD.IsSolid && !CloseMesh(subDMesh))
            {
                warning += "This subD might not be convertible to a solid or valid item in Tekla. " +
                         "You can mesh the subD manually in Rhino prior to transfer. ";
            }
            return GetTeklaFacetedBrepPrivate(subDMesh, ref warning);
        }

        /// <summary>
        /// The box becomes a mesh with one division per direction before conversion.
        /// </summary>
        public static Tekla.Structures.Geometry3d.FacetedBrep GetTeklaFacetedBrep(Rhino.Geometry.Box box, out string warning)
        {
            return GetTeklaFacetedBrep(Rhino.Geometry.Mesh.CreateFromBox(box, 1, 1, 1), out warning);
        }

        public static Tekla.Structures.Geometry3d.FacetedBrep GetTeklaFacetedBrep(Rhino.Geometry.Mesh mesh, out string warning)
        {
            warning = "";
            return GetTeklaFacetedBrepPrivate(mesh, ref warning);
        }

        /// <summary>
        /// Validity and closedness problems are added to the warning but do not stop the
        /// conversion; only a null mesh returns null. Vertices are scaled to millimetres, triangles
        /// keep three indices and quads four, and no holes are passed. Normals also go through
        /// GetTeklaVector, so their length is multiplied by Scale.
        /// </summary>
        private static FacetedBrep GetTeklaFacetedBrepPrivate(Rhino.Geometry.Mesh mesh, ref string warning)
        {
            warning = warning??"";
            if(mesh == null)
            {
                warning += "No mesh provided. ";
                return null;
            }
            if (!mesh.IsValid)
            {
                mesh.IsValidWithLog(out string log);
                warning += $"Mesh not valid: {log.Trim()} ";
            }
            if (!mesh.IsClosed)
                warning += $"Mesh not closed. ";

            var vertices = mesh.Vertices.Select(v => GetTeklaVector((Point3d)v)).ToArray();
            var faces = mesh.Faces.Select(f => f.IsTriangle ? new[] { f.A, f.B,f.C } : new[] { f.A, f.B, f.C, f.D }).ToArray();
            var holes = new Dictionary<int, int[][]>();

            //normals
            var normals = mesh.Normals.Select(n => GetTeklaVector((Vector3d)n)).ToArray();
            // Normals are matched to vertices by index, so a count mismatch is reported.
            if(vertices.Length != normals.Length)
                warning += $"Mesh vertices and normals count mismatch. ";

            return new Tekla.Structures.Geometry3d.FacetedBrepWithNormals(vertices, faces, holes, normals);
        }
        #region helper
        /// <summary>
        /// Welds vertices with tolerances of about 0.01 mm, rising tenfold each round toward 100
        /// mm, and stops at the first tolerance that closes the mesh. The mesh is modified in place
        /// even when it stays open.
        /// </summary>
        public static bool CloseMesh(Mesh mesh)
        {
            if(!mesh.IsClosed)
            {
                for (double alignTolerance =  0.01 *  InvertedScale; alignTolerance <= 100 * InvertedScale; alignTolerance *= 10)
                {
                    mesh.Vertices.Align(alignTolerance);
                    if (mesh.IsClosed)
                        break;
                }
            }
            return mesh.IsClosed;
        }

        /// <summary>
        /// Heron's formula: sides 3, 4 and 5 give s = 6 and an area of sqrt(6·3·2·1) = 6. Nearly
        /// collinear points can round the product below zero, which gives NaN.
        /// </summary>
        public static double AreaOfTriangle(Point3d pt1, Point3d pt2, Point3d pt3)
        {
            double a = pt1.DistanceTo(pt2);
            double b = pt2.DistanceTo(pt3);
            double c = pt3.DistanceTo(pt1);
            double s = (a + b + c) / 2.0;
            return Math.Sqrt(s * (s - a) * (s - b) * (s - c));
        }
        #endregion

        #region chamfers  
        /// <summary>
        /// Chamfer factories for ContourPoints: no chamfer for sharp points, the arc-point type for
        /// points on an arc, and the rounding type for hidden points.
        /// </summary>
        static Chamfer GetNoChamfer()
        {
            return new Chamfer { Type = Chamfer.ChamferTypeEnum.CHAMFER_NONE };
        }
        static Chamfer GetArcPointChamfer(double radius = 0)
        {
            return new Chamfer { Type = Chamfer.ChamferTypeEnum.CHAMFER_ARC_POINT };
        }
        static Chamfer GetRoundingChamfer(double radius = 0)
        {
            return new Chamfer { Type = Chamfer.ChamferTypeEnum.CHAMFER_ROUNDING, X = radius };
        }
        /// <summary>
        /// Only the arc-point type counts as round, so rounding chamfers, including hidden edges,
        /// return false.
        /// </summary>
        public static bool ChamferIsRound(Chamfer chamfer)
        {
            return chamfer.Type == Chamfer.ChamferTypeEnum.CHAMFER_ARC_POINT;
        }
        /// <summary>
        /// Hidden points are marked with a rounding chamfer whose size is left at its default.
        /// </summary>
        static Chamfer GetHiddenEdge()
        {
            return new Chamfer { Type = Chamfer.ChamferTypeEnum.CHAMFER_ROUNDING };
        }
        #endregion

        #region get solid/faces/holes
        /// <summary>
        /// Dispatches on the model object's type to that type's GetSolid. Boolean parts and surface
        /// treatments are read by selecting a Beam with the same identifier. Any other type returns
        /// null.
        /// </summary>
        public static Solid GetSolid(ModelObject obj)
        {
            Solid solid = null;
            if (obj is Part)
            {
                solid = (obj as Part).GetSolid();
            }
            else if (obj is BoltGroup)
            {
                solid = (obj as BoltGroup).GetSolid();
            }
            else if (obj is Reinforcement)
            {
                solid = (obj as Reinforcement).GetSolid();
            }
            else if (obj is BaseWeld)
            {
                solid = (obj as BaseWeld).GetSolid();
            }
            else if (obj is PourObject)
            {
                solid = (obj as PourObject).GetSolid();
            }
            else if (obj is BooleanPart)
            {
                var beam = new Beam() { Identifier = obj.Identifier };
                beam.Select();
                solid = beam.GetSolid();
            }
            else if (obj is SurfaceTreatment)
            {
                var beam = new Beam() { Identifier = obj.Identifier };
                beam.Select();
                solid = beam.GetSolid();
            }
            return solid;
        }
        #endregion

        #region ZMQ conversion
        /// <summary>
        /// Collects converted Tekla geometry by kind; Count adds up the lengths of all six lists
        /// and treats a null list as empty.
        /// </summary>
        public class ControlObjectInput
        {
            public List<Point> Points = new List<Point>();
            public List<LineSegment> Lines = new List<LineSegment>();
            public List<TeklaCircle> Circles = new List<TeklaCircle>();
            public List<Arc> Arcs = new List<Arc>();
            public List<Polycurve> Polycurves = new List<Polycurve>();
            public List<Plane> Planes = new List<Plane>();

            public int Count()
            {
                return (Points != null ? Points.Count : 0) + 
                    (Lines != null ? Lines.Count : 0) + 
                    (Circles != null ? Circles.Count : 0) + 
                    (Arcs != null ? Arcs.Count : 0) + 
                    (Polycurves != null ? Polycurves.Count : 0) + 
                    (Planes != null ? Planes.Count : 0);
            }
        }
        #endregion
    }
}
