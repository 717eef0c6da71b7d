/*
 * Tests a Grasshopper curve-component library by driving it through HostRun scripts. Each script
 * is a semicolon-separated list of place, set, wire, menu, copy and draw commands that builds and
 * solves a small definition. Tests then read an output parameter back. The theory turns every
 * output item into short text through Show and N, so one expected string covers a whole output.
 * The other tests check geometry directly, runtime messages, menu settings that survive copying,
 * display and bake side effects, obsolete-component upgraders and the registry listing.
 */
using System;
using System.Globalization;
using System.Linq;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using CurveComponents;
using Rhino.Geometry;
using Xunit;

namespace CSharp.Tests
{
    /// <summary>
    /// Every test calls Run, which builds a new HostRun, so ids such as x, a and pt can repeat from
    /// one case to the next.
    /// </summary>
    public class CurveComponentsTests
    {
        /// <summary>
        /// The trailing dot lets Run insert this prefix straight before the class name. Run adds it
        /// only to a place line of exactly three words that has no dot. For example, "place x
        /// Component_Line" becomes "place x CurveComponents.Component_Line". A line such as "place
        /// x CurveComponents.Offset.OffsetPolylineComponent" is left as written.
        /// </summary>
        const string NS = "CurveComponents.";
        // Lines of a script are split at ';'; "place x Class" may leave out the namespace.
        static HostRun Run(string script) => new HostRun().Do(script.Split(';').Select(s => s.Trim()).Where(s => s.Length > 0)
            .Select(s => s.StartsWith("place ") && s.Split(' ').Length == 3 && !s.Contains(".") ? s.Insert(s.LastIndexOf(' ') + 1, NS) : s).ToArray());

        /// <summary>
        /// Rounds to six decimals so floating-point noise can't change an expected string. For
        /// example, 9.6884482205 gives "9.688448" and 2.0000000001 gives "2". Adding 0.0 turns a
        /// negative zero into positive zero, so a result like -1e-9 prints as "0" and not "-0". The
        /// invariant culture keeps '.' as the decimal mark on any machine locale.
        /// </summary>
        static string N(double x) => (Math.Round(x, 6) + 0.0).ToString("0.######", CultureInfo.InvariantCulture);
        /// <summary>
        /// Uses the same comma form that the scripts use for points, for example "3,4,0".
        /// </summary>
        static string P(Point3d p) => $"{N(p.X)},{N(p.Y)},{N(p.Z)}";
        /// <summary>What an output item measures: curves by length and ends, circles and arcs by radius and centre.</summary>
        static string Show(object v)
        {
            // ScriptVariable unwraps Grasshopper wrappers to their RhinoCommon values, so a
            // GH_Curve item arrives here as a Curve. Line, Circle, Arc, Plane and Rectangle3d are
            // structs and not Curve subclasses, so the Curve case doesn't swallow them. Object has
            // to stay the final case.
            switch (v is IGH_Goo g ? g.ScriptVariable() : v)
            {
                // A null item prints "null", which is not the same as an empty output. Out joins
                // no items into "", so the ShortPath row (a null item) and the ProjectCurve row
                // (no items at all) expect different strings.
                case null: return "null";
                // For a line from 0,0,0 to 3,4,0 this gives "L5 0,0,0>3,4,0", since the length is
                // sqrt(9+16) = 5. A closed curve starts and ends at the same point, as in the
                // ellipse row "2,0,0>2,0,0 closed".
                case Curve c: return $"L{N(c.GetLength())} {P(c.PointAtStart)}>{P(c.PointAtEnd)}{(c.IsClosed ? " closed" : "")}";
                case Line l: return $"L{N(l.Length)} {P(l.From)}>{P(l.To)}";
                case Circle c: return $"r{N(c.Radius)} @{P(c.Center)}";
                // The angle is in radians, so a half circle shows as a3.141593.
                case Arc a: return $"r{N(a.Radius)} @{P(a.Center)} a{N(a.Angle)}";
                case Point3d p: return P(p);
                // The Z axis is cast to Point3d only so that P can format it.
                case Plane p: return $"O{P(p.Origin)} Z{P((Point3d)p.ZAxis)}";
                // Only the first face is shown. A BrepFace is a Surface, so the recursive call
                // lands in the Surface case. A Brep with no faces would throw here.
                case Brep b: return Show(b.Faces[0]);
                // Intervals print through their own ToString, which the expected strings show as
                // "0 To 2".
                case Surface f: return $"srf {f.Domain(0)} x {f.Domain(1)}";
                // Corners 0 and 2 are opposite each other, so the rectangle is described by its
                // perimeter and diagonal. For a 2 by 3 rectangle at the origin this gives "L10
                // 0,0,0>2,3,0".
                case Rectangle3d r: return $"L{N(r.Circumference)} {P(r.Corner(0))}>{P(r.Corner(2))}";
                // Only doubles go through N. Ints and bools fall to the final case and print as
                // "2" or "True".
                case double d: return N(d);
                case object o: return o.ToString();
            }
        }
        /// <summary>
        /// AllData(false) keeps null items so Show can print them. Items from every branch are
        /// flattened in tree order and joined with " | ", so a three-piece shatter becomes one
        /// string.
        /// </summary>
        static string Out(HostRun run, string id, int output) =>
            string.Join(" | ", run[id].Params.Output[output].VolatileData.AllData(false).Select(Show));

        /// <summary>
        /// Each row gives a script, the index of an output on component x, and the text of that
        /// output. In the scripts, points are "x,y,z", a line is its six end coordinates, list
        /// items are separated by " | ", a polyline is a run of braced points, an interval is "a To
        /// b", and inputs are named by nickname or index (x.0). For example, TangentLines from
        /// 5,0,0 to the unit circle has length sqrt(25-1) = 4.898979 and touches the circle at
        /// (1/5, sqrt(24)/5) = 0.2,0.979796.
        /// </summary>
        [Theory]
        // primitives
        [InlineData("place x Component_Line; set x.A 0,0,0; set x.B 3,4,0", 0, "L5 0,0,0>3,4,0")]
        [InlineData("place x Component_Circle; set x.R 2", 0, "r2 @0,0,0")]
        [InlineData("place x Component_CircleCNR; set x.C 1,1,0; set x.R -2", 0, "r2 @1,1,0")]
        [InlineData("place x Component_Circle3Pt; set x.A 1,0,0; set x.B 0,1,0; set x.C -1,0,0", 2, "1")]
        [InlineData("place x Component_CircleFitPoints; set x.P 1,0,0 | 0,1,0 | -1,0,0 | 0,-1,0", 0, "r1 @0,0,0")]
        [InlineData("place x Component_CircleTanTan; set x.A 0,0,0,4,0,0; set x.B 0,2,0,4,2,0; set x.P 2,1,0", 0, "r1 @2,1,0")]
        [InlineData("place x Component_CircleTanTanTan; set x.A 0,0,0,4,0,0; set x.B 0,2,0,4,2,0; set x.C 0,-1,0,0,3,0; set x.P 1.2,0.9,0", 0, "r1 @1,1,0")]
        [InlineData("place x Component_Ellipse; set x.R1 2; set x.R2 1", 0, "L9.688448 2,0,0>2,0,0 closed")]
        [InlineData("place x Component_Ellipse; set x.R1 1; set x.R2 2", 1, "0,1.732051,0")]
        [InlineData("place x Component_InCircle; set x.A 0,0,0; set x.B 4,0,0; set x.C 0,3,0", 0, "r1 @1,1,0")]
        [InlineData("place x Component_InEllipse; set x.A 0,0,0; set x.B 4,0,0; set x.C 0,3,0", 1, "O0,0,0 Z0,0,1")]
        [InlineData("place x Component_Arc; set x.R 2", 1, "6.283185")]
        [InlineData("place a Component_Arc; place x Component_Arc2; wire a.A x.0; set x.R 3; set x.2 0 To 1", 0, "r3 @0,0,0 a1")]
        [InlineData("place x Component_Arc3Pt; set x.A 1,0,0; set x.B 0,1,0; set x.C -1,0,0", 0, "r1 @0,0,0 a3.141593")]
        [InlineData("place x Component_ArcSED; set x.S 0,0,0; set x.E 2,0,0; set x.D 0,1,0", 0, "r1 @1,0,0 a3.141593")]
        [InlineData("place x Component_BiArc; set x.S 0,0,0; set x.Ts 0,1,0; set x.E 4,0,0; set x.Te 0,-1,0", 2, "L6.283185 0,0,0>4,0,0")]
        [InlineData("place x Component_BiArc; set x.S 0,0,0; set x.Ts 1,0,0; set x.E 4,0,0; set x.Te 1,0,0", 2, "L4 0,0,0>4,0,0")]
        [InlineData("place a Component_Circle; place b Component_CircleCNR; set b.C 5,0,0; place x Component_TangentArcs; wire a.C x.A; wire b.C x.B; set x.R 4", 0, "r4 @2.5,-4.330127,0 a1.047198")]
        [InlineData("place a Component_Circle; place x Component_TangentLines; set x.P 5,0,0; wire a.C x.C", 0, "L4.898979 5,0,0>0.2,0.979796,0")]
        [InlineData("place a Component_Circle; place b Component_CircleCNR; set b.C 5,0,0; place x Component_TangentLinesEx; wire a.C x.A; wire b.C x.B", 0, "L5 0,1,0>5,1,0")]
        [InlineData("place a Component_Circle; place b Component_CircleCNR; set b.C 5,0,0; place x Component_TangentLinesIn; wire a.C x.A; wire b.C x.B", 0, "L4.582576 0.4,0.916515,0>4.6,-0.916515,0")]
        [InlineData("place x Component_Line2Plane; set x.L 0,0,0,1,0,0; set x.A 1,0,0,1,0,0; set x.B 3,5,0,1,0,0", 0, "L2 1,0,0>3,0,0")]
        [InlineData("place x Component_Line4Pt; set x.L 0,0,0,1,0,0; set x.A -1,1,0; set x.B 5,2,0", 0, "L6 -1,0,0>5,0,0")]
        [InlineData("place x Component_LineFitPoints; set x.P 0,0,0 | 1,1,0 | 2,2,0", 0, "L2.828427 0,0,0>2,2,0")]
        [InlineData("place x Component_LineSDL; set x.S 1,0,0; set x.D 0,0,3; set x.L 2", 0, "L2 1,0,0>1,0,2")]
        [InlineData("place x Component_Polygon; set x.R 1; set x.S 4", 1, "5.656854")]
        [InlineData("place x Component_PolygonEdge; set x.E0 0,0,0; set x.E1 1,0,0; set x.P 0.5,1,0", 0, "L6 0,0,0>0,0,0 closed")]
        [InlineData("place x Component_Rectangle", 1, "12")]
        [InlineData("place x Component_Rectangle2Pt; set x.R 1", 1, "28.283185")]
        [InlineData("place x Component_Rectangle3Pt; set x.A 0,0,0; set x.B 2,0,0; set x.C 1,3,0", 0, "L10 0,0,0>2,3,0")]
        // splines
        [InlineData("place x Component_BezierSpan; set x.A 0,0,0; set x.At 1,0,0; set x.B 3,0,0; set x.Bt -1,0,0", 1, "3")]
        [InlineData("place x Component_Curve; set x.V 0,0,0 | 1,1,0 | 2,0,0 | 3,1,0; set x.D 1", 0, "L4.242641 0,0,0>3,1,0")]
        [InlineData("place x Component_InterpCurve; set x.V 0,0,0 | 1,0,0 | 2,0,0; set x.K 0", 1, "2")]
        [InlineData("place x Component_Polyline; set x.V 0,0,0 | 1,0,0 | 1,1,0; set x.C true", 0, "L3.414214 0,0,0>0,0,0 closed")]
        [InlineData("place x Component_KinkyCurve; set x.V 0,0,0 | 1,0,0 | 1,1,0 | 2,1,0", 0, "L3 0,0,0>2,1,0")]
        [InlineData("place x Component_PolyArc; set x.V 0,0,0 | 2,0,0 | 2,2,0; set x.T 0,-1,0", 0, "L5.141593 0,0,0>2,2,0")]
        [InlineData("place x Component_PolyArc; set x.V 0,0,0 | 1,1,0 | 2,0,0 | 3,-1,0", 0, "L4.712389 0,0,0>3,-1,0")]
        [InlineData("place x Component_InterpCurveWithTangents; set x.V 0,0,0 | 1,0,0 | 2,0,0; set x.Ts 1,0,0; set x.Te 1,0,0", 1, "2")]
        [InlineData("place x Component_InterpTangentialCurve; set x.V 0,0,0 | 1,0,0 | 2,0,0; set x.T 1,0,0 | 1,0,0 | 1,0,0", 0, "L2 0,0,0>2,0,0")]
        [InlineData("place x Component_SubCurve; set x.C 0,0,0,2,0,0; set x.D 0.5 To 1", 0, "L0.5 0.5,0,0>1,0,0")]
        [InlineData("place x Component_TweenCurves; set x.A 0,0,0,2,0,0; set x.B 0,2,0,2,2,0", 0, "L2 0,1,0>2,1,0")]
        [InlineData("place x Component_NurbsCurve; set x.P 0,0,0 | 1,1,0 | 2,0,0; set x.W 1 | 1 | 1; set x.K 0 | 0 | 1 | 1", 1, "2.295587")]
        [InlineData("place x Component_NurbsKnotVector; set x.N 5; set x.D 3", 0, "0 | 0 | 0 | 1 | 2 | 2 | 2")]
        [InlineData("place x Component_BlendCurve; set x.A 0,0,0,1,0,0; set x.B 2,0,0,3,0,0; set x.C 0", 0, "L1 1,0,0>2,0,0")]
        [InlineData("place x Component_BlendCurveThroughPoint; set x.A 0,0,0,1,0,0; set x.B 3,0,0,4,0,0; set x.P 2,0,0; set x.C 1", 0, "L2 1,0,0>3,0,0")]
        [InlineData("place x Component_Catenary; set x.A 0,0,0; set x.B 4,0,0; set x.L 6", 0, "L5.999468 0,0,0>4,0,0")]
        [InlineData("place x Component_Catenary; set x.A 0,0,0; set x.B 0,0,10; set x.L 12", 0, "L12 0,0,0>0,0,10")]
        [InlineData("place x Component_Catenary; set x.A 4,0,0; set x.B 0,0,0; set x.L 6", 0, "L5.999468 4,0,0>0,0,0")]
        [InlineData("place x Component_ConnectCurves; set x.C 0,0,0,1,0,0 | 2,0,0,3,0,0; set x.G 0; set x.L false", 0, "L3 0,0,0>3,0,0")]
        // utilities
        [InlineData("place x Component_ExtendCurve; set x.C 0,0,0,2,0,0; set x.L0 1; set x.L1 1", 0, "L4 -1,0,0>3,0,0")]
        [InlineData("place x Component_FlipCurve; set x.C 0,0,0,2,0,0", 0, "L2 2,0,0>0,0,0")]
        [InlineData("place x Component_JoinCurves; set x.C 0,0,0,2,0,0 | 2,2,0,2,0,0", 0, "L4 0,0,0>2,2,0")]
        [InlineData("place x Component_CurveSeam; set x.C {0,0,0} {2,0,0} {2,2,0} {0,2,0} {0,0,0}; set x.t 1.5", 0, "L8 2,1,0>2,1,0 closed")]
        [InlineData("place x Component_FilletCurve; set x.C {0,0,0} {2,0,0} {2,2,0}; set x.t 1; set x.R 0.5", 0, "L3.785398 0,0,0>2,2,0")]
        [InlineData("place x Component_OffsetCurve; set x.C {0,0,0} {2,0,0} {2,2,0} {0,2,0} {0,0,0}; set x.D 0.5; set x.3 1", 0, "L12 -0.5,-0.5,0>-0.5,-0.5,0 closed")]
        [InlineData("place x Component_OffsetCurveLoose; set x.C 0,0,0,2,0,0; set x.D 0.5; set x.P 0,0,0", 0, "L2 0,-0.5,0>2,-0.5,0")]
        [InlineData("place x Component_OffsetCurveLoose; set x.C 0,0,0,1,0,0; set x.D 0.5; set x.P 0,0,0", 0, "L1 0,-0.5,0>1,-0.5,0")]
        [InlineData("place x Component_OffsetCurveLoose3D; set x.C {0,0,0} {2,0,0} {2,2,0}; set x.D 0.5", 0, "L4 0.353553,-0.353553,0>2.353553,1.646447,0")]
        [InlineData("place x Component_OffsetCurveLoose3D; set x.C {0,0,0} {2,0,0} {2,2,0} {0,2,0} {0,0,0}; set x.D 0.5", 0, "L10.828427 -0.353553,-0.353553,0>-0.353553,-0.353553,0 closed")]
        [InlineData("place x Component_CollapsePolylineSegments; set x.P {0,0,0} {1,0,0} {1.1,0,0} {2,0,0}; set x.t 0.5", 1, "1")]
        [InlineData("place x Component_RebuildCurve; set x.C {0,0,0} {1,1,0} {2,0,0}; set x.D 3; set x.N 6", 0, "L2.717586 0,0,0>2,0,0")]
        [InlineData("place x Component_ReducePolyline; set x.P {0,0,0} {1,0.01,0} {2,0,0}; set x.T 0.1", 1, "1")]
        [InlineData("place x Component_SmoothPolyline; set x.P {0,0,0} {1,1,0} {2,0,0}; set x.S 1", 0, "L2 0,0,0>2,0,0")]
        [InlineData("place x Component_CurveToPolyline; set x.C {0,0,0} {1,1,0} {2,0,0}", 1, "2")]
        [InlineData("place c Component_InterpCurve; set c.V 0,0,0 | 1,1,0 | 2,0,0; place x Component_CurveToPolyline; wire c.C x.C; set x.Td 0.1; set x.E- 0.5", 1, "4")]
        [InlineData("place x Component_SimplifyCurve; set x.C {0,0,0} {1,0,0} {2,0,0} {2,1,0}", 1, "True")]
        [InlineData("place x Component_ShatterCurve; set x.0 0,0,0,2,0,0; set x.1 0.5 | 1.5", 0, "L0.5 0,0,0>0.5,0,0 | L1 0.5,0,0>1.5,0,0 | L0.5 1.5,0,0>2,0,0")]
        // intersections
        [InlineData("place x Component_CurveIntersection; set x.A 0,0,0,2,2,0; set x.B 0,2,0,2,0,0", 0, "1,1,0")]
        [InlineData("place x Component_CurveSelfIntersection; set x.C {0,0,0} {2,2,0} {2,0,0} {0,2,0}", 0, "1,1,0 | 1,1,0")]
        [InlineData("place x Component_CurvesIntersection; set x.C 0,0,0,2,2,0 | 0,2,0,2,0,0 | 0,1,0,2,1,0", 0, "1,1,0 | 1,1,0 | 1,1,0")]
        [InlineData("place x Component_CurveLineIntersection; set x.C {0,0,0} {2,0,0} {2,2,0}; set x.L 0,1,0,1,1,0", 0, "2,1,0")]
        [InlineData("place x Component_LineLineIntersection; set x.A 0,0,0,2,2,0; set x.B 0,2,0,2,0,0", 2, "1,1,0")]
        [InlineData("place x Component_CurvePlaneIntersection; set x.C {0,0,0} {2,0,0} {2,2,0}; set x.P 0,1,0,0,1,0", 0, "2,1,0")]
        [InlineData("place x Component_LinePlaneIntersection; set x.L 0,0,0,2,2,0; set x.P 1,0,0,1,0,0", 0, "1,1,0")]
        [InlineData("place x Component_TrimCurveRegion; set x.C 0,0,0,4,0,0; set x.R {1,-1,0} {3,-1,0} {3,1,0} {1,1,0} {1,-1,0}", 1, "L1 0,0,0>1,0,0 | L1 3,0,0>4,0,0")]
        [InlineData("place x Component_TrimCurveMultipleRegions; set x.C 0,0,0,4,0,0; set x.R {1,-1,0} {2,-1,0} {2,1,0} {1,1,0} {1,-1,0} | {3,-1,0} {5,-1,0} {5,1,0} {3,1,0} {3,-1,0}", 0, "L1 1,0,0>2,0,0 | L1 3,0,0>4,0,0")]
        // surfaces and Breps (kernel work like pulling, projecting and geodesics fails as the kernel does)
        [InlineData("place x Component_IsoCurve; set x.S 2,2; set x.uv 0.5,0.5,0", 1, "L2 0.5,0,0>0.5,2,0")]
        [InlineData("place x Component_IsoCurve_OBSOLETE; set x.S 2,2; set x.uv 0.5,0.5,0", 0, "L2 0,0.5,0>2,0.5,0")]
        [InlineData("place x Component_InterpCurveOnSurface; set x.S 2,2; set x.uv 0,0,0 | 1,1,0", 0, "null")]
        [InlineData("place x Component_ShortPath; set x.0 2,2; set x.1 0,0,0; set x.2 1,1,0", 0, "null")]
        [InlineData("place x Component_OffsetCurveOnSurface; set x.C 0,0,0,1,0,0; set x.S 2,2", 0, "")]
        [InlineData("place x Component_ProjectCurve; set x.C 0,0,0,1,0,0; set x.B 0,0,0,2,2,2", 0, "")]
        [InlineData("place x Component_PullCurve; set x.C 0,0,0,1,0,0; set x.S 2,2", 0, "null")]
        [InlineData("place x Component_SplitCurveBRep; set x.C -1,1,1,3,1,1; set x.B 0,0,0,2,2,2", 1, "0,1,1 | 2,1,1")]
        [InlineData("place x Component_SplitCurveMultipleBReps; set x.C -1,1,1,5,1,1; set x.B 0,0,0,2,2,2 | 3,0,0,4,2,2", 0, "L1 -1,1,1>0,1,1 | L2 0,1,1>2,1,1 | L1 2,1,1>3,1,1 | L1 3,1,1>4,1,1 | L1 4,1,1>5,1,1")]
        [InlineData("place x Component_TrimCurveBRep; set x.C -1,1,1,3,1,1; set x.B 0,0,0,2,2,2", 0, "L2 0,1,1>2,1,1")]
        [InlineData("place x Component_TrimCurveMultipleBReps; set x.C -1,1,1,5,1,1; set x.B 0,0,0,2,2,2 | 3,0,0,4,2,2", 1, "L1 -1,1,1>0,1,1 | L1 2,1,1>3,1,1 | L1 4,1,1>5,1,1")]
        [InlineData("place x Component_ControlPointLoft; set x.C 0,0,0,2,0,0 | 0,1,1,2,1,1 | 0,2,0,2,2,0; set x.D 2", 0, "srf 0 To 2 x 0 To 1")]
        [InlineData("place a Component_Curve; set a.V 0,0,0 | 1,0,0 | 2,0,0; set a.D 1; place b Component_Curve; set b.V 0,2,0 | 1,2,2 | 2,2,0; set b.D 2; place x Component_ControlPointLoft; wire a.C x.C; wire b.C x.C", 0, "srf 0 To 2 x 0 To 1")]
        [InlineData("place x Component_FitLoft; set x.C 0,0,0,2,0,0 | 0,1,1,2,1,1 | 0,2,0,2,2,0; set x.Dv 2", 0, "srf 0 To 1 x 0 To 1")]
        // hidden and obsolete versions
        [InlineData("place x Component_Arc_OBSOLETE; set x.R 2", 0, "L6.283185 2,0,0>-2,0,0")]
        [InlineData("place x Component_Arc3Pt_OBSOLETE; set x.A 1,0,0; set x.B 0,1,0; set x.C -1,0,0", 2, "1")]
        [InlineData("place x Component_ArcSED_OBSOLETE; set x.S 0,0,0; set x.E 2,0,0; set x.D 0,1,0", 0, "L3.141593 0,0,0>2,0,0")]
        [InlineData("place x Component_CircleFit_OBSOLETE; set x.A 0,0,0,1; set x.B 5,0,0,1; set x.R 4", 0, "r4 @2.5,-4.330127,0")]
        [InlineData("place x Component_CurveLineIntersection_OBSOLETE; set x.C {0,0,0} {2,0,0} {2,2,0}; set x.L 0,1,0,1,1,0", 0, "2,1,0")]
        [InlineData("place x Component_CurveLineIntersection_OBSOLETEASWELL; set x.C {0,0,0} {2,0,0} {2,2,0}; set x.L 0,1,0,1,1,0", 2, "1")]
        [InlineData("place x Component_InterpCurve_OBSOLETE; set x.V 0,0,0 | 1,0,0 | 2,0,0", 1, "2")]
        [InlineData("place x Component_InterpCurveWithTangents_OBSOLETE; set x.V 0,0,0 | 1,0,0 | 2,0,0; set x.Ts 1,0,0; set x.Te 1,0,0", 1, "2")]
        [InlineData("place x Component_InterpCurveWithTangents_OBSOLETEASWELL; set x.V 0,0,0 | 1,0,0 | 2,0,0; set x.Ts 1,0,0; set x.Te 1,0,0", 1, "2")]
        [InlineData("place x Component_PolyArc_OBSOLETE; set x.V 0,0,0 | 1,1,0 | 2,0,0 | 3,-1,0", 0, "L4.712389 0,0,0>3,-1,0")]
        [InlineData("place x Component_Rectangle_OBSOLETE; set x.R 0", 1, "7")]
        [InlineData("place x Component_Rectangle3Pt_OBSOLETE; set x.A 0,0,0; set x.B 2,0,0; set x.C 1,3,0", 1, "10")]
        [InlineData("place x ComponentTwoByFourJam; set x.R {0,0,0} {10,0,0} {10,10,0} {0,10,0} {0,0,0}; set x.W 1; set x.S 100", 0, "L28.185347 0.71,0,0>9.219883,10,0")]
        [InlineData("place x CurveComponents.Offset.OffsetPolylineComponent; set x.P {0,0,0} {2,0,0} {2,2,0} {0,2,0} {0,0,0}; set x.D 0.5", 0, "L4 0.5,0.5,0>0.5,0.5,0 closed")]
                public void JobComputes(string script, int output, string expected) => Assert.Equal(expected, Out(Run(script), "x", output));

        /// <summary>
        /// Casts the unwrapped value of the item-th item (nulls included) to T. It throws if the
        /// output has fewer items or holds a different type. A null item also fails the cast when T
        /// is a struct such as Circle.
        /// </summary>
        static T Value<T>(HostRun run, string id, int output, int item = 0) =>
            (T)run[id].Params.Output[output].VolatileData.AllData(false).ElementAt(item).ScriptVariable();

        [Fact]
        public void CurvesPassThroughTheirPointsAndShapesMeasureUp()
        {
            // Builds five components in one definition. The join j gets the interpolated curve and
            // the square's outline. The curve starts at 0,0,0, the centre of the radius-1 square,
            // so the two pieces share no end point.
            var run = Run("place ic Component_InterpCurve; set ic.V 0,0,0 | 1,1,0 | 2,0,0 | 3,1,0; place c Component_Circle; set c.R 2;" +
                "place pg Component_Polygon; set pg.R 1; set pg.S 4; place e Component_InEllipse; set e.A 0,0,0; set e.B 4,0,0; set e.C 0,3,0;" +
                "place j Component_JoinCurves; wire ic.C j.C; wire pg.P j.C");
            // Output 0 of the interpolated curve is the curve itself.
            var ic = Value<Curve>(run, "ic", 0);
            // The curve has to pass through every vertex it was given, which is tested as a
            // closest point within 1e-9.
            foreach (var p in new[] { new Point3d(0, 0, 0), new Point3d(1, 1, 0), new Point3d(2, 0, 0), new Point3d(3, 1, 0) })
                Assert.True(ic.ClosestPoint(p, out double t) && ic.PointAt(t).DistanceTo(p) < 1e-9);
            // Circle is a struct with no length of its own, so it is wrapped in an ArcCurve.
            // Radius 2 must give a length of 4π to nine decimals.
            Assert.Equal(4 * Math.PI, new ArcCurve(Value<Circle>(run, "c", 0)).GetLength(), 9);
            // A polygon with S = 4 has to come back as a polyline with exactly four segments.
            Assert.True(Value<Curve>(run, "pg", 0).TryGetPolyline(out var square) && square.SegmentCount == 4);
            // the Steiner inellipse touches each side at its midpoint
            var e = Value<Curve>(run, "e", 0);
            // For the triangle 0,0 / 4,0 / 0,3 the side midpoints are (0+4)/2,0 = 2,0;
            // (4+0)/2,(0+3)/2 = 2,1.5; and 0,1.5.
            foreach (var m in new[] { new Point3d(2, 0, 0), new Point3d(2, 1.5, 0), new Point3d(0, 1.5, 0) })
                Assert.True(e.ClosestPoint(m, out double t) && e.PointAt(t).DistanceTo(m) < 1e-9);
            // Because the two curves don't touch, joining them leaves two separate curves.
            Assert.Equal(2, run.Out("j", 0).Length);
        }

        /// <summary>
        /// Each row gives a script, a message level and a message that must appear among x's
        /// messages at that level. Using Contains lets other messages at the same level be present.
        /// As worked cases: 0,0,0 / 1,0,0 / 2,0,0 all lie on the x axis; a catenary of length 3
        /// can't span the distance 4; and the extensions -1.5 + -1 = -2.5 remove more than the
        /// curve length of 2. For the knot vector, degree 5 is above the point count less one, 3 -
        /// 1 = 2.
        /// </summary>
        [Theory]
        [InlineData("place x Component_Circle3Pt; set x.A 0,0,0; set x.B 1,0,0; set x.C 2,0,0", GH_RuntimeMessageLevel.Error, "三点不可以共线")]
        [InlineData("place x Component_Arc3Pt; set x.A 0,0,0; set x.B 1,0,0; set x.C 2,0,0", GH_RuntimeMessageLevel.Warning, "共线点产生线段而非圆弧")]
        [InlineData("place x Component_Polygon; set x.R 0", GH_RuntimeMessageLevel.Warning, "多边形半径不能为0")]
        [InlineData("place x Component_Polygon; set x.S 2", GH_RuntimeMessageLevel.Warning, "多边形必须最少有3边")]
        [InlineData("place x Component_Polyline; set x.V 0,0,0 | 1,0,0 | 1,0,0 | 2,0,0", GH_RuntimeMessageLevel.Warning, "1个零长度的分段被塌缩以创建有效的多重直线")]
        [InlineData("place x Component_Polyline; set x.V 1,0,0", GH_RuntimeMessageLevel.Warning, "多重直线的点不足")]
        [InlineData("place x Component_CurveSeam; set x.C 0,0,0,2,0,0; set x.t 1", GH_RuntimeMessageLevel.Remark, "曲线未封闭，此接缝无法被调整")]
        [InlineData("place x Component_ExtendCurve; set x.C 0,0,0,2,0,0; set x.L0 -1.5; set x.L1 -1", GH_RuntimeMessageLevel.Error, "负延伸长度比曲线长。")]
        [InlineData("place x Component_FilletCurve; set x.C {0,0,0} {2,0,0} {2,2,0}; set x.t 1; set x.R -1", GH_RuntimeMessageLevel.Error, "半径必须大于等于0")]
        [InlineData("place x Component_NurbsKnotVector; set x.N 1", GH_RuntimeMessageLevel.Error, "不能计算少于2个点的节点向量。")]
        [InlineData("place x Component_NurbsKnotVector; set x.N 3; set x.D 5", GH_RuntimeMessageLevel.Warning, "阶数不能大于[PointCount-1]。")]
        [InlineData("place x Component_Catenary; set x.A 0,0,0; set x.B 4,0,0; set x.L 3", GH_RuntimeMessageLevel.Warning, "链是紧绷的")]
        [InlineData("place x Component_BiArc; set x.S 0,0,0; set x.Ts 0,1,0; set x.E 0,0,0; set x.Te 0,-1,0; set x.R 0", GH_RuntimeMessageLevel.Error, "双圆弧无法被拟合")]
        [InlineData("place x Component_TrimCurveMultipleRegions; set x.C 0,0,0,4,0,0; set x.R 1,-1,0,1,1,0", GH_RuntimeMessageLevel.Warning, "仅封闭切割用区域能被使用。")]
        [InlineData("place x Component_CircleFitPoints; set x.P 1,0,0", GH_RuntimeMessageLevel.Warning, "至少需要两个有效的不同点。")]
        [InlineData("place x Component_InterpCurveOnSurface; set x.S 2,2; set x.uv 0,0,0 | 1,1,0", GH_RuntimeMessageLevel.Error, "曲面上曲线内插失败")]
        [InlineData("place x Component_OffsetCurveOnSurface; set x.C 0,0,0,1,0,0; set x.S 2,2", GH_RuntimeMessageLevel.Warning, "曲线偏移失败。")]
        [InlineData("place x Component_SwingArc; set x.C 0,0,0 | 1,0,0; set x.R 0", GH_RuntimeMessageLevel.Error, "Radius cannot be zero")]
        [InlineData("place x Component_SwingArc; set x.C 0,0,0; set x.R 1", GH_RuntimeMessageLevel.Error, "Insufficient points for a Swing curve, you need at least 2")]
        public void RejectedInputsGiveMessages(string script, GH_RuntimeMessageLevel level, string message) =>
            Assert.Contains(message, Run(script).Messages("x", level));

        /// <summary>
        /// Checks that a menu choice changes the result, shows in the component's Message and is
        /// carried to a copy.
        /// </summary>
        [Fact]
        public void MenusAndCopiesKeepSettings()
        {
            // The closed 2 by 2 square meets the line y = 1 on two sides, so the count on output 2
            // starts at 2.
            var run = Run("place x Component_CurveLineIntersection; set x.C {0,0,0} {2,0,0} {2,2,0} {0,2,0} {0,0,0}; set x.L 0,1,0,1,1,0");
            Assert.Equal(new[] { "2" }, run.Out("x", 2));
            // The menu item is picked by its label text. The copy y is given the same inputs again
            // so that its Message can be checked on a solved component.
            run.Do("menu x 限制为第一个(L)", "copy y x", "set y.C {0,0,0} {2,0,0} {2,2,0} {0,2,0} {0,0,0}", "set y.L 0,1,0,1,1,0");
            Assert.Equal("限第一个", run["x"].Message);
            // Once the menu setting is on, the count drops from 2 to 1.
            Assert.Equal(new[] { "1" }, run.Out("x", 2));
            Assert.Equal("限第一个", run["y"].Message);

            // CurvePointAt is a parameter and not a component, so it is wired without an input
            // name. It takes the quarter setting from its menu, and pt2 is a copy that has to be
            // wired to the line again.
            run.Do("place ln Component_Line", "set ln.A 0,0,0", "set ln.B 4,0,0", "place pt Component_CurvePointAt", "wire ln.L pt", "menu pt 1/4(四分之一)", "copy pt2 pt", "wire ln.L pt2");
            // A quarter of the way along the length-4 line from 0,0,0 is 1,0,0. Reading this from
            // the copy pt2 shows the fraction was carried over. AllData(true) skips null items.
            Assert.Equal(new Point3d(1, 0, 0), ((GH_Point)((IGH_Param)run.Host.Objects["pt2"]).VolatileData.AllData(true).First()).Value);
            // The saved state is the stored fraction as text.
            Assert.Equal("0.25", ((Component_CurvePointAt)run.Host.Objects["pt"]).SaveState());

            // The tween factor 0.25 is set on t, then set again on the copy t2 together with its
            // inputs.
            run.Do("place t Component_TweenCurves", "set t.A 0,0,0,2,0,0", "set t.B 0,2,0,2,2,0", "set t.F 0.25", "copy t2 t", "set t2.A 0,0,0,2,0,0", "set t2.B 0,2,0,2,2,0", "set t2.F 0.25");
            // Between the lines at y = 0 and y = 2, factor 0.25 gives y = 0 + 0.25 × 2 = 0.5.
            Assert.Equal("L2 0,0.5,0>2,0.5,0", Out(run, "t2", 0));
        }

        [Fact]
        public void DrawingAndBakingGoThroughTheDisplayAndDocument()
        {
            // The draw commands write what the display receives into run.Log.
            var run = Run("place x Component_BiArc; set x.S 0,0,0; set x.Ts 0,1,0; set x.E 4,0,0; set x.Te 0,-1,0; place ln Component_Line; set ln.A 0,0,0; set ln.B 4,0,0;" +
                "place pt Component_CurvePointAt; wire ln.L pt; place op CurveComponents.Offset.OffsetPolylineComponent; set op.P {0,0,0} {2,0,0} {2,2,0} {0,2,0} {0,0,0}; set op.D 0.5; draw x; draw pt");
            var log = run.Log.ToString();
            // The biarc from 0,0,0 to 4,0,0 with tangents +y and -y has length 2π, which is a half
            // circle of radius 2 about 2,0,0. Its top is 2,2,0.
            Assert.Contains("draw: marker at {2, 2, 0}", log);
            // With no menu setting, pt is drawn at 2,0,0, the middle of the line from 0,0,0 to
            // 4,0,0.
            Assert.Contains("draw: points {2, 0, 0}", log);
            // The object count is taken before baking so that only the objects added by the bake
            // are counted.
            var doc = Rhino.RhinoDoc.ActiveDoc; int before = doc.Objects.Count; var ids = new System.Collections.Generic.List<Guid>();
            ((GH_Component)run["op"]).BakeGeometry(doc, doc.CreateDefaultAttributes(), ids);
            // The document must gain more objects than there are reported ids, and at least one id
            // must be reported.
            Assert.True(doc.Objects.Count - before > ids.Count && ids.Count > 0);
        }

        [Fact]
        public void UpgradersSwapObsoleteComponentsAndTheListingHidesThem()
        {
            // Only a gets inputs. For b and c the test checks the type and inputs of the upgraded
            // component, not a solved result.
            var run = Run("place a Component_InterpCurve_OBSOLETE; set a.V 0,0,0 | 1,0,0 | 2,0,0; place b Component_InterpCurveWithTangents_OBSOLETE; place c Component_InterpCurveWithTangents_OBSOLETEASWELL");
            var doc = run.Host.Document;
            // Upgrade returns a new component built from the old one inside the host's document.
            var up1 = (IGH_Component)new Component_InterpCurveUpgrader().Upgrade(run["a"], doc);
            Assert.IsType<Component_InterpCurve>(up1);
            // Input 3 of the upgraded component is K, the same input the current InterpCurve rows
            // set with x.K.
            Assert.Equal("K", up1.Params.Input[3].NickName);
            // The tangent upgraders form a chain. The first goes from the oldest type to
            // OBSOLETEASWELL, and the second, checked below, goes from there to the current type.
            Assert.IsType<Component_InterpCurveWithTangents_OBSOLETEASWELL>(new Component_InterpCurveWithTangentsUpgrader().Upgrade(run["b"], doc));
            var up3 = (IGH_Component)new Component_InterpCurveWithTangentsUpgrader2().Upgrade(run["c"], doc);
            Assert.IsType<Component_InterpCurveWithTangents>(up3);
            // The upgraded component must not keep any input with the nickname D.
            Assert.DoesNotContain(up3.Params.Input, p => p.NickName == "D");

            // List writes the registered library and its components as text lines.
            var list = new System.IO.StringWriter(); Host.HostSession.List(list);
            Assert.Contains("library CurveComponents: 曲线电池", list.ToString());
            // Each component line lists the full type name, name, nickname, category and
            // subcategory, then the hidden and obsolete flags, all separated by " | ".
            Assert.Contains("CurveComponents.Component_InterpCurve_OBSOLETE | 内插 | IntCrv | 曲线 | Spline | hidden | obsolete", list.ToString());
        }
    }
}
