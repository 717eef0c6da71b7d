/*
 * Drives the field components through a scripted host session. Each test places components, wires
 * them, sets their inputs as text, then checks the text of the outputs, the runtime messages, the
 * meshes built or the drawing lines logged. Field makers feed an evaluator, a merger, a breaker, a
 * field-line tracer and section displays, so most tests build a small chain and read the end of
 * it. Symbol components are checked through their text form, their drawing and whether their
 * settings survive a copy.
 */
using System;
using System.Drawing;
using System.Linq;
using FieldComponents;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;
using Xunit;

namespace CSharp.Tests
{
    public class FieldComponentsTests
    {
        /// <summary>
        /// Places the field component as f with the given place command, then places an evaluator
        /// ev fed from f.F. The sample points are joined with " | " so each one becomes its own
        /// item of ev.P. Output 0 of ev then holds one force vector per point and output 1 holds
        /// one strength per point.
        /// </summary>
        static HostRun Evaluate(string place, params string[] points) =>
            new HostRun().Do(place, "place ev FieldComponents.EvaluateField", "wire f.F ev.F", "set ev.P " + string.Join(" | ", points));

        /// <summary>
        /// Takes the first item of type T from the chosen output's volatile data, flattened across
        /// branches; First throws if there is none.
        /// </summary>
        static T Item<T>(HostRun run, string id, int output = 0) => run[id].Params.Output[output].VolatileData.AllData(false).OfType<T>().First();

        static string[] Drawn(HostRun run, string id)
        {
            // Log text written before this length belongs to earlier commands, so it is skipped.
            var before = run.Log.ToString().Length;
            run.Do("draw " + id);
            // Keeps only the lines that start with draw:, trimmed of surrounding whitespace.
            return run.Log.ToString().Substring(before).Split('\n').Where(l => l.StartsWith("draw:")).Select(l => l.Trim()).ToArray();
        }

        [Fact]
        public void PointChargeFallsWithItsDecayAndFlipsWithItsSign()
        {
            // The charge sits at the origin. The sample points are at distances 1 and 2 from it,
            // and one sits on the charge itself.
            var run = Evaluate("place f FieldComponents.CreatePointCharge", "1,0,0", "2,0,0", "0,0,0");
            run.Do("set f.P 0,0,0");
            // The expected values show a 1/r² fall-off: 1 at r=1 and 1/2² = 0.25 at r=2. The point
            // on the charge has no value and leaves a null entry.
            Assert.Equal(new[] { "{1, 0, 0}", "{0.25, 0, 0}", null }, run.Out("ev", 0));
            Assert.Equal(new[] { "1", "0.25", null }, run.Out("ev", 1));
            Assert.Contains("力场无法在给定位置被求值", run.Messages("ev", GH_RuntimeMessageLevel.Warning));
            run.Do("set f.D 3", "set f.C -1");
            // With decay 3 and charge -1, r=2 gives 1/2³ = 0.125, and the sign reverses both
            // vectors.
            Assert.Equal(new[] { "{-1, 0, 0}", "{-0.125, 0, 0}", null }, run.Out("ev", 0));
            // A box limits the charge: outside it the force is zero.
            run.Do("set f.B -1.5,-1,-1,1.5,1,1");
            // The box spans x from -1.5 to 1.5, so the point at x=1 keeps its force and the point
            // at x=2 gets zero.
            Assert.Equal(new[] { "{-1, 0, 0}", "{0, 0, 0}", null }, run.Out("ev", 0));
            // Invalid numbers give no field.
            run.Do("set f.C NaN");
            Assert.Empty(run.Out("f", 0).Where(s => s != null));
        }

        [Fact]
        public void LineChargeIntegratesAlongItsSegment()
        {
            // The segment runs from the origin to (2,0,0). The samples are beside its middle,
            // beyond its end and on the segment itself.
            var run = Evaluate("place f FieldComponents.CreateLineCharge", "1,1,0", "3,0,0", "1,0,0");
            run.Do("set f.L 0,0,0,2,0,0");
            // Beside the middle at distance 1, the ends lie at ±45°, giving sin45° + sin45° =
            // 1.414 across the segment. Beyond the end, the integral of 1/(3-x)² for x from 0 to 2
            // is 1 - 1/3 = 0.667. The point on the segment yields null.
            Assert.Equal(new[] { "{0, 1.414213562, 0}", "{0.6666666667, 0, 0}", null }, run.Out("ev", 0));
        }

        [Fact]
        public void SpinForceTurnsAboutThePlaneAxisWithinItsRadius()
        {
            // Two samples lie at distance 1 from the axis, one of them raised to z=5. One lies at
            // distance 3 and one on the axis.
            var run = Evaluate("place f FieldComponents.CreateSpinForce", "1,0,0", "0,1,5", "3,0,0", "0,0,0");
            run.Do("set f.R 2");
            // Both points at distance 1 get the same size, turned a quarter about Z, so height
            // along the axis doesn't matter. At distance 3, beyond radius 2, and on the axis
            // itself, the force is zero.
            Assert.Equal(new[] { "{0, 0.25, 0}", "{-0.25, 0, 0}", "{0, 0, 0}", "{0, 0, 0}" }, run.Out("ev", 0));
            run.Do("set f.P 0,0,0,0,0,-1", "set f.D 1");
            // Flipping the plane normal to -Z reverses the turn at (1,0,0), and decay 1 changes
            // its size from 0.25 to 0.5.
            Assert.Equal("{0, -0.5, 0}", run.Out("ev", 0)[0]);
        }

        [Fact]
        public void VectorForceIsItsChordInsideItsBox()
        {
            var run = Evaluate("place f FieldComponents.CreateVectorForce", "0.5,0.5,0.5", "2,2,2");
            // With the line from the origin to (0,0,2) and no box set, every point gets that
            // chord, {0,0,2}.
            run.Do("set f.L 0,0,0,0,0,2");
            Assert.Equal(new[] { "{0, 0, 2}", "{0, 0, 2}" }, run.Out("ev", 0));
            run.Do("set f.B 0,0,0,1,1,1");
            // With the unit-cube box, (0.5,0.5,0.5) is inside and keeps the chord, while (2,2,2)
            // is outside and gets zero.
            Assert.Equal(new[] { "{0, 0, 2}", "{0, 0, 0}" }, run.Out("ev", 0));
        }

        [Fact]
        public void MergedOppositeChargesPullAlongXAndBreakBackIntoTwo()
        {
            // A positive charge sits at x=-1 and a negative one at x=1. Both are merged into f,
            // which feeds the evaluator and the breaker.
            var run = new HostRun().Do("place a FieldComponents.CreatePointCharge", "set a.P -1,0,0",
                "place b FieldComponents.CreatePointCharge", "set b.P 1,0,0", "set b.C -1",
                "place f FieldComponents.MergeFields", "wire a.F f.F", "wire b.F f.F",
                "place ev FieldComponents.EvaluateField", "wire f.F ev.F", "set ev.P 0,0,0",
                "place br FieldComponents.BreakField", "wire f.F br.F");
            // At the origin the positive charge pushes toward +x with 1 and the negative charge
            // pulls toward +x with 1, so the sum is {2,0,0}.
            Assert.Equal(new[] { "{2, 0, 0}" }, run.Out("ev", 0));
            Assert.Equal(new[] { "Field (2 elements)" }, run.Out("f", 0));
            // Breaking the two-element field gives one single-element field per element.
            Assert.Equal(new[] { "Field (1 element)", "Field (1 element)" }, run.Out("br", 0));
            // Merging copies the elements; breaking shares them with the merged field.
            var merged = Item<GH_Field>(run, "f");
            Assert.NotSame(Item<GH_Field>(run, "a").Elements[0], merged.Elements[0]);
            // Element 1 of the merged field, which came from b, is the very object held by the
            // breaker's last field.
            Assert.Same(merged.Elements[1], run[("br")].Params.Output[0].VolatileData.AllData(false).OfType<GH_Field>().Last().Elements[0]);
        }

        [Fact]
        public void FieldLineRunsAwayFromAPositiveChargeInTheStepsAsked()
        {
            var run = new HostRun().Do("place f FieldComponents.CreatePointCharge", "set f.P -1,0,0",
                "place fl FieldComponents.FieldLine", "wire f.F fl.F", "set fl.P -0.9,0,0", "set fl.N 10", "set fl.M 1 | 2 | 3 | 4");
            // Each output curve is one field line traced with one of the solvers 1 to 4.
            var lines = run[("fl")].Params.Output[0].VolatileData.AllData(false).Cast<GH_Curve>().Select(c => (PolylineCurve)c.Value).ToList();
            Assert.Equal(4, lines.Count);
            foreach (var l in lines)
            {
                Assert.Equal(11, l.PointCount);
                // Eleven points are the start plus ten steps. Going from x=-0.9 to x=0.1 means
                // every solver moved 1.0 straight away from the charge along x.
                Assert.Equal(0.1, l.PointAtEnd.X, 9);
            }
        }

        [Fact]
        public void FieldLineSolversDifferInAccuracyAroundASpin()
        {
            // A spin of radius 10 and decay 1 turns about the Z axis, with the line started at
            // (1,0,0). An exact trace would stay at distance 1.
            var run = new HostRun().Do("place f FieldComponents.CreateSpinForce", "set f.R 10", "set f.D 1",
                "place fl FieldComponents.FieldLine", "wire f.F fl.F", "set fl.P 1,0,0", "set fl.N 20", "set fl.A 0.2", "set fl.M 1 | 4");
            // Each entry is the distance of a line's end from the origin, with solver 1 first and
            // solver 4 second.
            var ends = run[("fl")].Params.Output[0].VolatileData.AllData(false).Cast<GH_Curve>().Select(c => new Vector3d(c.Value.PointAtEnd).Length).ToArray();
            // Over twenty steps, solver 1 drifts outward past 1.1, while solver 4 stays at 1 to
            // three places.
            Assert.True(ends[0] > 1.1);
            Assert.Equal(1.0, ends[1], 3);
        }

        [Fact]
        public void FieldLineRejectsBadInputs()
        {
            // With no field wired, the tracer only warns.
            var run = new HostRun().Do("place fl FieldComponents.FieldLine", "set fl.P 0,0,0");
            Assert.NotEmpty(run.Messages("fl", GH_RuntimeMessageLevel.Warning));
            run.Do("place f FieldComponents.CreatePointCharge", "set f.P 1,0,0", "wire f.F fl.F", "set fl.M 5");
            // Solver number 5 lies outside the range 1 to 4 and is an error.
            Assert.Contains("无效的解算器类型", run.Messages("fl", GH_RuntimeMessageLevel.Error));
            run.Do("set fl.M 4", "set fl.A 0");
            // Accuracy 0 with solver 4 makes the trace fail with an error.
            Assert.Contains("力场线无法被解算", run.Messages("fl", GH_RuntimeMessageLevel.Error));
            run.Do("set fl.A 0.1", "set fl.N 0");
            Assert.Empty(run.Messages("fl", GH_RuntimeMessageLevel.Error));
            // Zero steps raises no error and leaves a single null line.
            Assert.Equal(new string[] { null }, run.Out("fl", 0));
        }

        [Fact]
        public void ScalarSectionColoursByStrength()
        {
            // The charge sits one unit above the origin. The section is the square from -2 to 2 in
            // XY, asked for 4 cells.
            var run = new HostRun().Do("place f FieldComponents.CreatePointCharge", "set f.P 0,0,1",
                "place s FieldComponents.FieldScalarSection", "wire f.F s.F", "set s.S -2,-2,2,2", "set s.N 4");
            var mesh = Item<GH_Mesh>(run, "s").Value;
            // Four cells make a 2 by 2 grid, so there are 3 by 3 = 9 vertices, each with its own
            // colour.
            Assert.Equal(new[] { 9, 4, 9 }, new[] { mesh.Vertices.Count, mesh.Faces.Count, mesh.VertexColors.Count });
            // Vertex 4 is the centre (0,0,0), straight under the charge at distance 1. A corner is
            // farther away and gets a different colour.
            Assert.Equal(Color.FromArgb(200, 175, 0).ToArgb(), mesh.VertexColors[4].ToArgb());
            Assert.NotEqual(mesh.VertexColors[4].ToArgb(), mesh.VertexColors[0].ToArgb());
            // A vertex on the charge can't be evaluated and takes the lowest colour.
            run.Do("set f.P 0,0,0");
            Assert.Equal(Color.Black.ToArgb(), Item<GH_Mesh>(run, "s").Value.VertexColors[4].ToArgb());
            // A section wider than tall gets more cells across.
            run.Do("set s.S 0,0,4,1", "set s.N 100");
            // A 4 by 1 section asked for 100 cells gets 20 by 5 of them, so there are (20+1)·(5+1)
            // = 126 vertices.
            Assert.Equal(new[] { 21 * 6 }, new[] { Item<GH_Mesh>(run, "s").Value.Vertices.Count });
        }

        [Fact]
        public void DirectionSectionColoursByDirectionAndReportsANonPositiveCount()
        {
            // The force is {0,0,2} inside the box from 0 to 1 in x and y and -1 to 1 in z. The 2
            // by 1 section asks for zero cells.
            var run = new HostRun().Do("place f FieldComponents.CreateVectorForce", "set f.L 0,0,0,0,0,2", "set f.B 0,0,-1,1,1,1",
                "place s FieldComponents.FieldDirectionSection", "wire f.F s.F", "set s.S 0,0,2,1", "set s.N 0");
            // A zero count is an error, yet a mesh is still made.
            Assert.Contains("总数必须为正", run.Messages("s", GH_RuntimeMessageLevel.Error));
            var mesh = Item<GH_Mesh>(run, "s").Value;
            // The mesh still has 9 coloured vertices, a 3 by 3 grid.
            Assert.Equal(9, mesh.VertexColors.Count);
            // The unit direction (0,0,1) maps each component through (c+1)·127, giving
            // 127,127,254.
            Assert.Equal(Color.FromArgb(127, 127, 254).ToArgb(), mesh.VertexColors[0].ToArgb());
            // The last vertex lies outside the box, where the force is zero and the colour is
            // black.
            Assert.Equal(Color.Black.ToArgb(), mesh.VertexColors[8].ToArgb());
        }

        [Fact]
        public void PerpendicularSectionBlendsItsTwoColours()
        {
            // The force points straight down -Z inside the box, and the C- colour is set to red.
            var run = new HostRun().Do("place f FieldComponents.CreateVectorForce", "set f.L 0,0,0,0,0,-3", "set f.B 0,0,-1,1,1,1",
                "place s FieldComponents.FieldUpDownSection", "wire f.F s.F", "set s.S 0,0,2,1", "set s.N 2", "set s.C- 255,0,0");
            var colours = Item<GH_Mesh>(run, "s").Value.VertexColors;
            // Vertex 0 lies in the box, where the force points fully down, so it takes the C-
            // colour.
            Assert.Equal(Color.FromArgb(255, 0, 0).ToArgb(), colours[0].ToArgb());
            // Vertex 2 lies at x=2, outside the box. There the force is zero and the colour sits
            // halfway, at 255,128,128.
            Assert.Equal(Color.FromArgb(255, 128, 128).ToArgb(), colours[2].ToArgb());
        }

        [Fact]
        public void ArrowSectionDrawsOneArrowACellAlongTheField()
        {
            // The force is {1,0,0} everywhere. A 4 by 4 section asked for 4 cells gives a 2 by 2
            // grid of 2-unit cells.
            var run = new HostRun().Do("place f FieldComponents.CreateVectorForce", "set f.L 0,0,0,1,0,0",
                "place t FieldComponents.FieldArrowSection", "wire f.F t.F", "set t.S 0,0,4,4", "set t.N 4");
            var arrows = Drawn(run, "t");
            Assert.Equal(4, arrows.Length);
            // The first cell's arrow crosses it along x from 0.1 to 1.9 through the cell centre at
            // y=1, leaving 0.1 at each side.
            Assert.Contains("draw: arrow {0.1, 1, 0} to {1.9, 1, 0} colour 150,0,0 thickness 2 head 0.45", arrows);
            // The clipping box reaches the last arrow's tip at 2 + 1.9 = 3.9.
            Assert.Equal(3.9, ((GH_Component)run["t"]).ClippingBox.Max.X, 9);
        }

        [Fact]
        public void SimpleSymbolMakesAHoleOnlyForHollowStyles()
        {
            var run = new HostRun().Do("place s FieldComponents.Component_CreateSimplePointShaderDisplay");
            // The default settings give the pin style, whose text includes a hole size.
            Assert.Equal(new[] { "样式:图钉, 尺寸:12, 孔洞:6, 描边:1.2, 填充:HotPink, 边:#7F345A" }, run.Out("s", 0));
            ((Param_Number)run["s"].Params.Input[2]).UseDegrees = true;
            run.Do("set s.X 3", "set s.S 5", "set s.R 90");
            // With input 2 in degrees, the rotation 90 shows as 90°. Style 3 is not hollow, so its
            // text lists no hole.
            Assert.Equal(new[] { "样式:十字, 尺寸:5, 描边:1, 角度:90°, 填充:HotPink, 边:#7F345A" }, run.Out("s", 0));
            run.Do("set s.S 0");
            // A size of 0 gives no symbol at all.
            Assert.Equal(new string[] { null }, run.Out("s", 0));
        }

        [Fact]
        public void AdvancedSymbolTakesEverySetting()
        {
            var run = new HostRun().Do("place s FieldComponents.Component_CreateAdvancedPointShaderDisplay");
            Assert.Equal(new[] { "样式:标签, 尺寸:20, 孔洞:10, 描边:2, 填充:YellowGreen, 边:DarkGreen" }, run.Out("s", 0));
            // These settings turn on world space, pick style 5, zero the secondary size and set
            // the stroke to 0.25. The resulting text lists no hole.
            run.Do("set s.A true", "set s.X 5", "set s.S2 0", "set s.W 0.25");
            Assert.Equal(new[] { "样式:圆形 (实心), 世界空间, 尺寸:20, 描边:0.25, 填充:YellowGreen, 边:DarkGreen" }, run.Out("s", 0));
        }

        [Fact]
        public void SymbolDisplayDrawsItsPointsByStyle()
        {
            var run = new HostRun().Do("place s FieldComponents.Component_CreateSimplePointShaderDisplay",
                "place d FieldComponents.Component_SymbolDisplay", "set d.P 0,0,0 | 1,2,3 | 4,5,6", "wire s.D d.D");
            // One draw call holds all three points, with the colours as RGB, the size as the
            // radius, the hole as the secondary size, and pixel units.
            Assert.Equal(new[] { "draw: points {0, 0, 0} {1, 2, 3} {4, 5, 6} style Pin stroke 127,52,90 fill 255,105,180 radius 12 width 1.2 secondary 6 rotation 0 pixels" },
                Drawn(run, "d"));
            // The clipping box reaches the highest point, at z=6.
            Assert.Equal(6, ((GH_Component)run["d"]).ClippingBox.Max.Z, 9);
            // Typed symbols: one drawing call each, the world-space flag handed on.
            run.Do("place t FieldComponents.Component_SymbolDisplay", "set t.P 1,1,1 | 2,2,2", "set t.D 样式:三角, 尺寸:0.5, 世界空间, 填充:#00FF00 | Size:2, Fill:Red");
            var drawn = Drawn(run, "t");
            Assert.Equal(2, drawn.Length);
            // The first text sets the triangle style, size 0.5 and a green fill; its stroke keeps
            // 139,0,139.
            Assert.StartsWith("draw: points {1, 1, 1} style Triangle stroke 139,0,139 fill 0,255,0 radius 0.5", drawn[0]);
            Assert.EndsWith("world units", drawn[0]);
            // The second text uses the keys Size and Fill, giving a red fill and radius 2.
            Assert.Contains("fill 255,0,0 radius 2", drawn[1]);
            // Text that doesn't parse fails to convert; an invalid symbol is skipped; a locked component draws nothing.
            run.Do("set t.D Size:-1 | 样式:无");
            Assert.NotEmpty(run.Messages("t", GH_RuntimeMessageLevel.Error));
            // Neither text yields a drawable symbol, so nothing is drawn.
            Assert.Empty(Drawn(run, "t"));
            run["d"].Locked = true;
            // Locking d stops its drawing.
            Assert.Empty(Drawn(run, "d"));
        }

        [Fact]
        public void SymbolSettingsSurviveACopy()
        {
            var run = new HostRun().Do("place d FieldComponents.Component_SymbolDisplay", "set d.P 0,0,0");
            // This symbol has several non-default settings and is stored as persistent data on
            // input 1 of d.
            var symbol = new SymbolDisplay { Style = SymbolStyle.心形, WorldSpace = true, PrimaryRadius = 3, Rotation = 1, FillColour = Color.Blue };
            ((Parameter_SymbolDisplayProperties)run["d"].Params.Input[1]).SetPersistentData(symbol);
            run.Do("copy e d");
            var copy = ((Parameter_SymbolDisplayProperties)run["e"].Params.Input[1]).PersistentData.AllData(false).Single();
            // CompareTo returns 0 because the copy holds the same settings.
            Assert.Equal(0, symbol.CompareTo((SymbolDisplay)copy));
            // The text form reads back under a culture with a decimal comma.
            var culture = System.Globalization.CultureInfo.CurrentCulture;
            // The finally block restores the culture, so a failed assertion can't leave de-DE in
            // place for later tests.
            try
            {
                // This culture writes decimals with a comma.
                System.Globalization.CultureInfo.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
                symbol.PrimaryRadius = 2.5f;
                Assert.True(SymbolDisplay.ParseString(symbol.ToString(), out var text));
                Assert.Equal(2.5f, text.PrimaryRadius);
            }
            finally { System.Globalization.CultureInfo.CurrentCulture = culture; }
        }
    }
}
