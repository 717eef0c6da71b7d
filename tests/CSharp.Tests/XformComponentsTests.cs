/*
 * Checks the transform components through the scripted host. The theory runs each component on a
 * single point and compares the moved point and the name of its transform. The facts cover
 * geometry types, compound and inverse transforms, arrays, morphs, triangle solvers, rejected
 * inputs, menu settings kept through copies, and surface-based mappings. Points are compared as
 * numbers parsed from their text, so differences in the last printed digits don't fail a test.
 */
using System;
using System.Globalization;
using System.Linq;
using Grasshopper.Kernel;
using Xunit;

namespace CSharp.Tests
{
    public class XformComponentsTests
    {
        /// <summary>Places one component and gives it "nick=text" inputs; "nick<x,y,z" wires in a point made by a move.</summary>
        static HostRun Run(string cls, params string[] inputs) =>
            new HostRun().Do(new[] { "place c " + cls }.Concat(inputs.SelectMany(i => i.Contains("<")
                ? new[] { "place p Component_Move", "set p.G " + i.Split('<')[1], "set p.T 0,0,0", "wire p.G c." + i.Split('<')[0] }
                : new[] { "set c." + i.Replace("=", " ") })).ToArray());

        /// <summary>
        /// Strips the braces and parses each comma-separated coordinate with the invariant culture,
        /// so "{1, 2, 3}" becomes 1, 2, 3.
        /// </summary>
        static double[] Xyz(string text) =>
            text.Trim('{', '}').Split(',').Select(s => double.Parse(s, CultureInfo.InvariantCulture)).ToArray();

        static void Near(string expected, string actual)
        {
            double[] e = Xyz(expected), a = Xyz(actual);
            // Each coordinate must lie within 1e-9 of its expected value; the failure message
            // shows both texts.
            Assert.True(e.Zip(a, (x, y) => Math.Abs(x - y)).All(d => d < 1e-9), $"expected {expected}, got {actual}");
        }

        [Theory]
        [InlineData("Component_Move", "{2,2,3}", "Translation", "G=1,2,3", "T=1,0,0")]
        [InlineData("Component_Mirror", "{1,2,-3}", "Scale", "G=1,2,3", "P=0,0,0")]
        [InlineData("Component_Rotate", "{0,1,0}", "Rotation", "G=1,0,0")]
        [InlineData("Component_Rotate3D", "{0,0,1}", "Rotation", "G=1,0,0", "X=0,-1,0")]
        [InlineData("Component_RotateAxis", "{1,0,1}", "Rotation", "G=1,1,0")]
        [InlineData("Component_RotateVector", "{0,-2,0}", "Generic", "G=2,0,0", "T=0,-1,0")]
        [InlineData("Component_Scale", "{2,2,2}", "Scale", "G=1,1,1", "F=2")]
        [InlineData("Component_ScaleNU", "{2,3,4}", "Scale", "G=1,1,1", "X=2", "Y=3", "Z=4")]
        [InlineData("Component_Orient", "{1,0,5}", "Orientation", "G=1,0,0", "B=0,0,5")]
        [InlineData("Component_OrientDir", "{5,0,2}", "Compound (Scale, Rotation, Translation)", "G=0,0,1", "pB=5,0,0", "dB=0,0,2")]
        [InlineData("Component_Project", "{1,2,0}", "Projection", "G<1,2,3", "P=0,0,0")]
        [InlineData("Component_ProjectAlong", "{-2,2,0}", "Compound (Projection, Rotation, Scale)", "G<1,2,3", "D=-1,0,-1")]
        [InlineData("Component_ShearAngle", "{0.7071067811865476,0,0.7071067811865476}", "Generic", "G=0,0,1", "Ax=0", "Ay=0.7853981633974483")]
        [InlineData("Component_ShearVector", "{1,0,1}", "Generic", "G=0,0,1", "T=1,0,1")]
        [InlineData("Component_CameraObscura", "{-2,-4,-6}", "Generic", "G=1,2,3", "F=2")]
        [InlineData("Component_BoxMapping", "{2,2,2}", "Compound (Scale, Orientation)", "G=1,1,1", "S=0,0,0,2,2,2", "T=0,0,0,4,4,4")]
        [InlineData("Component_MoveOntoPlane", "{1,1,0}", "Translation", "G=1,1,5")]
        [InlineData("Component_MoveAwayFrom", "{0,0,7}", "Translation", "G=0,0,2", "E=0,0,0", "D=5")]
        public void TransformComponentsMoveAPointAndGiveTheirTransform(string cls, string point, string xform, params string[] inputs)
        {
            // The component is placed as c. An input written as G<... arrives through a Move
            // component p instead of as set data.
            var run = Run(cls, inputs);
            Assert.Empty(run.Messages("c", GH_RuntimeMessageLevel.Error));
            // For example, ProjectAlong moves (1,2,3) along (-1,0,-1) by 3 to reach z=0 at
            // (-2,2,0). CameraObscura with F=2 maps (1,2,3) through the origin to (-2,-4,-6).
            // BoxMapping maps the 0..2 box onto the 0..4 box, so (1,1,1) goes to (2,2,2).
            Near(point, run.Out("c", 0).Single());
            // Output 1 is the transform, whose text names its kind or the parts of a compound.
            Assert.Equal(xform, run.Out("c", 1).Single());
        }

        [Fact]
        public void ScalingABoxScalesItsSizeAndANonUniformScaleMakesACircleOrArcAnEllipseAndATurnedRectangleAParallelogram()
        {
            // A box is scaled by 2. A unit circle and an arc through (1,0,0), (0,1,0) and (-1,0,0)
            // are each stretched 2 along X. A 2 by 1 rectangle is stretched 2 along X, and the
            // same rectangle is also turned 45° first, then stretched and read back as control
            // points.
            var run = new HostRun().Do("place bx Param_Box", "set bx 0,0,0,1,1,1", "place s Component_Scale", "wire bx s.G", "set s.F 2",
                "place ci Param_Circle", "set ci 0,0,0,1", "place nu Component_ScaleNU", "wire ci nu.G", "set nu.X 2",
                "place ar CurveComponents.Component_Arc3Pt", "set ar.A 1,0,0", "set ar.B 0,1,0", "set ar.C -1,0,0",
                "place na Component_ScaleNU", "wire ar.A na.G", "set na.X 2",
                "place r Param_Rectangle", "set r 2,1", "place sr Component_ScaleNU", "wire r sr.G", "set sr.X 2",
                "place ro LinearXForms.Component_Rotate", "wire r ro.G", "set ro.A 0.785398163397448",
                "place nr Component_ScaleNU", "wire ro.G nr.G", "set nr.X 2", "place cp AnalysisComponents.Component_ControlPoints", "wire nr.G cp.C");
            Assert.Equal("Box (V:8)", run.Out("s", 0).Single());
            // The circle becomes a 2 by 1 ellipse with a perimeter of about 9.688, and the half
            // arc gives half of that.
            Assert.StartsWith("Nurbs Curve (L:9.68844", run.Out("nu", 0).Single());
            Assert.StartsWith("Nurbs Curve (L:4.84422", run.Out("na", 0).Single());
            // Unturned, the stretch keeps a rectangle, now 4 by 1.
            Assert.Equal("Rectangle (4 x 1)", run.Out("sr", 0).Single());
            // Corner (2,1) turned 45° is (0.707,2.121), and doubling x gives (1.414,2.121). Corner
            // (0,1) becomes (-0.707,0.707), then (-1.414,0.707), so the right angle is lost.
            Near("{1.414213562,2.121320344,0}", run.Out("cp", 0)[2]);
            Near("{-1.414213562,0.7071067812,0}", run.Out("cp", 0)[3]);
        }

        [Fact]
        public void CompoundInverseSplitAndApplyWorkOnTransforms()
        {
            // Two moves of +1 along x are compounded, applied to the origin and split. The inverse
            // of the first move is applied to (2,0,0).
            var run = new HostRun().Do("place m1 Component_Move", "set m1.G 0,0,0", "set m1.T 1,0,0", "place m2 Component_Move", "set m2.G 0,0,0",
                "set m2.T 1,0,0", "place cm Component_CompoundTransforms", "wire m1.X cm.T", "wire m2.X cm.T",
                "place ap Component_ApplyTransform", "set ap.G 0,0,0", "wire cm.X ap.T", "place sp Component_SplitTransforms", "wire cm.X sp.T",
                "place iv Component_InverseTransform", "wire m1.X iv.T", "place a2 Component_ApplyTransform", "set a2.G 2,0,0", "wire iv.T a2.T");
            Assert.Equal("Compound (Translation, Translation)", run.Out("cm", 0).Single());
            // Both translations together move the origin to (2,0,0).
            Near("{2,0,0}", run.Out("ap", 0).Single());
            Assert.Equal(new[] { "Translation", "Translation" }, run.Out("sp", 0));
            // The inverse moves (2,0,0) back by 1 to (1,0,0).
            Near("{1,0,0}", run.Out("a2", 0).Single());
        }

        [Fact]
        public void ArraysCopyAlongTheirSteps()
        {
            var run = Run("Component_ArrayLinear", "G=0,0,0", "D=0,0,1", "N=3");
            // Three copies are spaced by the step (0,0,1).
            Assert.Equal(new[] { "{0, 0, 0}", "{0, 0, 1}", "{0, 0, 2}" }, run.Out("c", 0));
            var polar = Run("Component_ArrayPolar", "G=1,0,0", "N=4").Out("c", 0);
            // Four copies of (1,0,0) sit a quarter turn apart about Z.
            foreach (var (e, a) in new[] { "{1,0,0}", "{0,1,0}", "{-1,0,0}", "{0,-1,0}" }.Zip(polar, (e, a) => (e, a))) Near(e, a);
            // A 3 by 2 grid gives 6 copies here, and a 2 by 2 by 2 grid gives 8 copies on the next
            // line.
            Assert.Equal(6, Run("Component_ArrayRectangular", "G=0,0,0", "X=3", "Y=2").Out("c", 0).Length);
            Assert.Equal(8, Run("Component_ArrayBox", "G=0,0,0", "X=2", "Y=2", "Z=2").Out("c", 0).Length);
            Assert.Equal(3, Run("Component_ArrayCurve", "G=0,0,0", "C=0,0,0,10,0,0", "N=3").Out("c", 0).Length);
            var ks = Run("Component_Kaleidoscope", "G=1,0.5,0", "S=4").Out("c", 0);
            Assert.Equal(4, ks.Length);
            // Four segments give four copies, the first at the input point.
            Near("{1,0.5,0}", ks[0]);
        }

        [Fact]
        public void MorphsMoveLineEndsByTheirFormulas()
        {
            // The line at x=1 runs from z=0 to z=10 around the Z axis. It keeps its base, while
            // its top turns a quarter to (0,1,10).
            Assert.EndsWith("{1, 0, 0} to {0, 1, 10}", Run("Twist", "G=1,0,0,1,0,10", "X=0,0,0,0,0,10").Out("c", 0).Single());
            // With radius 1 at the base and 2 at the top, the top end moves from x=1 to x=2.
            Assert.EndsWith("{1, 0, 0} to {2, 0, 10}", Run("Taper", "G=1,0,0,1,0,10", "X=0,0,0,0,0,10", "R0=1", "R1=2").Out("c", 0).Single());
        }

        [Fact]
        public void TriangleSolversAndCentres()
        {
            var rt = Run("RightTriangleTrig", "P=3", "Q=4");
            // Legs 3 and 4 give hypotenuse 5 on output 4, and output 0 is atan2(4,3).
            Assert.Equal("5", rt.Out("c", 4).Single());
            Assert.Equal(Math.Atan2(4, 3), double.Parse(rt.Out("c", 0).Single(), CultureInfo.InvariantCulture), 9);
            var tt = Run("TriangleTrig", "A=3", "B=4", "C=5");
            // For sides 3, 4 and 5, output 2 is a right angle.
            Assert.Equal(Math.PI / 2, double.Parse(tt.Out("c", 2).Single(), CultureInfo.InvariantCulture), 9);
            var corners = new[] { "A=0,0,0", "B=3,0,0", "C=0,3,0" };
            // The centroid of (0,0), (3,0) and (0,3) is their mean, (1,1).
            Near("{1,1,0}", Run("TriangleCentroid", corners).Out("c", 0).Single());
            corners = new[] { "A=0,0,0", "B=4,0,0", "C=1,3,0" };
            // For the circumcentre, x=2 comes from the first two corners. Then 4 + y² = 1 + (3-y)²
            // gives y=1.
            Near("{2,1,0}", Run("TriangleCircumcentre", corners).Out("c", 0).Single());
            // For the orthocentre, the altitude from C is x=1. The altitude from A runs
            // perpendicular to BC's direction (-3,3), so it is y=x. They meet at (1,1).
            Near("{1,1,0}", Run("TriangleOrthocentre", corners).Out("c", 0).Single());
            // A right triangle: two bisectors run parallel to a leg and end on the hypotenuse.
            var right = Run("TriangleCircumcentre", "A=0,0,0", "B=4,0,0", "C=0,3,0");
            // A right triangle's circumcentre is the midpoint of its hypotenuse, (2,1.5).
            Near("{2,1.5,0}", right.Out("c", 0).Single());
            Assert.Equal("Line (L:1.5)", right.Out("c", 1).Single());
        }

        [Fact]
        public void RejectedInputsGiveTheirMessages()
        {
            // A hypotenuse of 5 exceeds 1 + 1.
            Assert.Contains("R边长大于P和Q的和，这不是一个有效的三角形。", Run("RightTriangleTrig", "P=1", "Q=1", "R=5").Messages("c", GH_RuntimeMessageLevel.Error));
            // P longer than the hypotenuse: the solver stops with what it knows.
            Assert.Null(Run("RightTriangleTrig", "P=5", "R=3").Out("c", 0).Single());
            // Zero segments is an error.
            Assert.Contains("分段数必须大于0", Run("Component_Kaleidoscope", "G=1,0,0", "S=0").Messages("c", GH_RuntimeMessageLevel.Error));
            // F=0,0,0 is a zero-length source vector.
            Assert.Contains("自向量零长度", Run("Component_RotateVector", "G=1,0,0", "F=0,0,0").Messages("c", GH_RuntimeMessageLevel.Error));
            // The source box has zero height.
            Assert.Contains("来源方盒不能是退化的", Run("Component_BoxMapping", "G=1,1,1", "S=0,0,0,2,2,0", "T=0,0,0,4,4,4").Messages("c", GH_RuntimeMessageLevel.Error));
        }

        [Fact]
        public void SanityCheckRescalesFarGeometryAndLeavesNearGeometry()
        {
            // Two points lie far from the origin, 1e5 apart along y.
            var run = Run("Component_SanityCheck", "G=1e7,0,0 | 1e7,100000,0");
            // The box centre is (1e7,5e4,0), so the first point sits at (0,-5e4,0) from it. The
            // expected (0,-0.5,0) means a scale of 1e-5, which fits the 1e5 span into 1.
            Near("{0,-0.5,0}", run.Out("c", 0)[0]);
            // Output 1 still holds the point at its original place.
            Near("{1e7,0,0}", run.Out("c", 1)[0]);
            // A point near the origin is left alone with a remark.
            Assert.Contains("几何体被认为已经是理智的", Run("Component_SanityCheck", "G=1,2,3").Messages("c", GH_RuntimeMessageLevel.Remark));
        }

        [Fact]
        public void MenusChangeSettingsThatCopiesKeep()
        {
            // Picks the point type from the menu, then copies c as c2.
            var run = Run("Component_RandomVariableTypes", "N=3").Do("menu c 点", "copy c2 c");
            Assert.Equal("点", run["c"].Message);
            Assert.Equal(XformComponents.Component_RandomVariableTypes.RandomType.Point, ((XformComponents.Component_RandomVariableTypes)run["c2"]).Type);
            run.Do("set c.L0 0,0,0", "set c.L1 1,1,1");
            // Three random points appear once both bounds are set.
            Assert.Equal(3, run.Out("c", 0).Count(p => p.StartsWith("{")));
            run.Do("set c2.N 2", "set c2.L0 0,0,0", "set c2.L1 1,1,1");
            Assert.Equal("点", run["c2"].Message);
            // The copy keeps the point type and follows its own count of 2.
            Assert.Equal(2, run.Out("c2", 0).Count(p => p.StartsWith("{")));
            run.Do("place m Component_Move", "set m.G 0,0,0", "set m.T 1,2,3", "place t TransformMatrix", "wire m.X t", "menu t 5 小数位", "copy t2 t");
            // Five digits survive the copy.
            Assert.Equal(5, ((XformComponents.TransformMatrix)run.Host.Objects["t2"]).Digits);
            // M23 is the move's z translation, 3.
            Assert.Equal(3.0, ((XformComponents.TransformMatrix)run.Host.Objects["t"]).DisplayTransform.M23);
        }

        /// <summary>Adds a floating host parameter to the canvas, then runs the script lines.</summary>
        static HostRun Floating(HostRun run, string id, IGH_Param param, params string[] lines)
        {
            // Registers the parameter under the id so the script can address it, then adds it to
            // the document.
            run.Host.Objects[id] = param;
            run.Host.Document.AddObject(param, false);
            return run.Do(lines);
        }

        [Fact]
        public void TwistedBoxesFromCornersAndSurfacesAndTheBoxMorphIntoThem()
        {
            // A 2-unit box has corner G raised from z=2 to z=4. Its output feeds a box morph from
            // the unit box and a parameter that draws it.
            var run = Run("Component_CreateTwistedBox", "A=0,0,0", "B=2,0,0", "C=2,2,0", "D=0,2,0", "E=0,0,2", "F=2,0,2", "G=2,2,4", "H=0,2,2")
                .Do("place bm Component_BoxMorph", "set bm.G 0.5,0.5,0.5", "set bm.R 0,0,0,1,1,1", "wire c.B bm.T", "place t Parameter_TwistedBox", "wire c.B t", "draw t");
            // The centre maps into the twisted box. x and y double to 1, and z is half the mean
            // top height, (2+2+4+2)/4 = 2.5, so 1.25.
            Near("{1,1,1.25}", run.Out("bm", 0).Single());
            // The box's 12 edges are drawn as lines.
            Assert.Equal(12, run.Log.ToString().Split('\n').Count(l => l.StartsWith("draw: line ")));
            // A flat reference box is an error.
            Assert.Contains("无法从退化的方盒进行变形", run.Do("set bm.R 0,0,0,1,1,0").Messages("bm", GH_RuntimeMessageLevel.Error));
            // A 4 by 2 surface raised by height 3 has its far corner at (4,2,3).
            Assert.Contains("{4, 2, 3}", Run("Component_CreateSurfaceBox", "S=0,0,4,2", "D=0 To 4, 0 To 2", "H=3").Out("c", 0).Single());
            // The second surface, at z=1, forms the top.
            Assert.EndsWith("{4, 0, 1}; {4, 2, 1}; {0, 2, 1})", Run("Component_Create2SurfaceBox", "Sa=0,0,4,2", "Da=0 To 4, 0 To 2",
                "Sb=0,0,1 4,0,1 4,2,1 0,2,1", "Db=0 To 1, 0 To 1").Out("c", 0).Single());
        }

        [Fact]
        public void ControlPointDeformMovesMatchingControlPointsOfCurvesSurfacesAndMeshes()
        {
            // The line end at the control point (4,0,0) moves up by (0,0,1).
            Assert.EndsWith("{0, 0, 0} to {4, 0, 1}", Run("Component_ControlPointDeform", "G=0,0,0,4,0,0", "P=4,0,0", "M=0,0,1").Out("c", 0).Single());
            // A floating surface over 0..4 by 0..2 is wired in, and its corner (4,2,0) is moved up
            // by 1.
            var run = Floating(Run("Component_ControlPointDeform", "P=4,2,0", "M=0,0,1"), "s", new Grasshopper.Kernel.Parameters.Param_Surface(), "set s 0,0,4,2", "wire s c.G");
            var srf = ((Grasshopper.Kernel.Types.GH_Brep)run["c"].Params.Output[0].VolatileData.AllData(true).Single()).Value.Faces[0];
            // At parameter (4,2) the surface now sits at z=1.
            Assert.Equal(1, srf.PointAt(4, 2).Z, 9);
            run = Floating(Floating(Run("Component_ControlPointDeform", "P=1,1,1", "M=0,0,1"), "b", new Grasshopper.Kernel.Parameters.Param_Brep(), "set b 0,0,0,1,1,1"),
                "m", new Grasshopper.Kernel.Parameters.Param_Mesh(), "wire b m", "wire m c.G");
            var mesh = ((Grasshopper.Kernel.Types.GH_Mesh)run["c"].Params.Output[0].VolatileData.AllData(true).Single()).Value;
            // The unit box brep is meshed through a floating mesh parameter, and its vertex at
            // (1,1,1) moves up to z=2.
            Assert.Equal(2, mesh.Vertices.Max(v => v.Z));
            // The box brep itself has six faces and is rejected.
            Assert.Contains("有不止一张面的Breps不能通过控制点来畸变。", run.Do("place c2 Component_ControlPointDeform", "wire b c2.G", "set c2.P 1,1,1", "set c2.M 0,0,1").Messages("c2", GH_RuntimeMessageLevel.Error));
            // One point with two motion vectors is an error.
            Assert.Contains("你必须提供等量的点与运动向量", Run("Component_ControlPointDeform", "G=1,1,1", "P=1,1,1", "M=0,0,1|0,0,2").Messages("c", GH_RuntimeMessageLevel.Error));
            // A point has no control points to move.
            Assert.Contains("类型为Point的几何体不能由控制点来畸变", Run("Component_ControlPointDeform", "G=1,1,1", "P=1,1,1", "M=0,0,1").Messages("c", GH_RuntimeMessageLevel.Error));
        }

        [Fact]
        public void SurfaceMirrorsAndMorphsCarryPointsOntoSurfaces()
        {
            // Above the surface at z=0, the point mirrors straight down.
            Near("{1,1,-3}", Run("Component_MirrorSurface", "G=1,1,3", "S=0,0,4,2").Out("c", 0).Single());
            // (5,1,1) lies beyond the x=4 edge. By default it mirrors in the z=0 plane to
            // (5,1,-1).
            Near("{5,1,-1}", Run("Component_MirrorSurface", "G=5,1,1", "S=0,0,4,2").Out("c", 0).Single());
            // With F false it mirrors through the closest surface point, (4,1,0): 2·(4,1,0) -
            // (5,1,1) = (3,1,-1).
            Near("{3,1,-1}", Run("Component_MirrorSurface", "G=5,1,1", "S=0,0,4,2", "F=false").Out("c", 0).Single());
            var old = Run("Component_MirrorSurface_OBSOLETE", "P=1,1,3", "S=0,0,4,2", "F=false");
            Near("{1,1,-3}", old.Out("c", 0).Single());
            Assert.Equal("6", old.Out("c", 1).Single());
            var uvw = new[] { "G=0.5,0.5,0.5", "R=0,0,0,1,1,1", "S=0,0,4,2", "U=0 To 4", "V=0 To 2", "W=0 To 1" };
            // The unit reference box maps onto the 4 by 2 surface with W from 0 to 1, so its
            // centre goes to (2,1,0.5).
            Near("{2,1,0.5}", Run("Component_MorphToSurfaceSpace", uvw).Out("c", 0).Single());
            // A U domain from 1 to 1 has no length.
            Assert.Contains("曲面空间U尺度不能为0", Run("Component_MorphToSurfaceSpace", uvw.Concat(new[] { "U=1 To 1" }).ToArray()).Messages("c", GH_RuntimeMessageLevel.Error));
            // A flat reference box has no volume.
            Assert.Contains("参考空间的体积不能为0", Run("Component_MorphToSurfaceSpace", uvw.Concat(new[] { "R=0,0,0,1,1,0" }).ToArray()).Messages("c", GH_RuntimeMessageLevel.Error));
            var splop = Run("Splop", "G=1,1,0", "S=0,0,4,2", "uv=2,1,0");
            // (1,1,0) is placed about the surface point at uv (2,1): (2,1) + (1,1) gives (3,2,0).
            Near("{3,2,0}", splop.Out("c", 0).Single());
            // With angles in degrees, a 90° turn maps the offset (1,1) to (-1,1), giving (1,2,0).
            // The copy is taken after that.
            Near("{1,2,0}", splop.Do("menu c.A Degrees", "set c.A 90", "copy c2 c").Out("c", 0).Single());
            // The copy keeps all six inputs.
            Assert.Equal(6, ((IGH_Component)splop.Host.Objects["c2"]).Params.Input.Count);
            // The point is carried from the first surface to the second one, which lies at z=1.
            Near("{4,2,1}", Run("Sporph", "G=0.5,0.5,0", "S0=0,0,4,2", "P0=0,0,0", "S1=0,0,1 8,0,1 8,4,1 0,4,1", "P1=0,0,0").Out("c", 0).Single());
        }

        [Fact]
        public void MatrixDisplayKeepsItsDigitsThroughACopy()
        {
            // Builds a 2 by 2 matrix filled with the values 1 to 4.
            var run = new HostRun().Do("place m Component_ConstructMatrix", "set m.R 2", "set m.C 2", "set m.V 1|2|3|4", "place d DisplayMatrix", "wire m.M d",
                "menu d 5 小数位", "copy d2 d");
            Assert.Equal(5, ((XformComponents.DisplayMatrix)run.Host.Objects["d2"]).Digits);
            // Row 1, column 0 holds 3, so the values fill the matrix row by row.
            Assert.Equal(3.0, ((XformComponents.DisplayMatrix)run.Host.Objects["d"]).CurrentMatrix[1, 0]);
        }
    }
}
