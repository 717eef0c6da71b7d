/*
 * Drives Grasshopper curve-analysis, dimension, Brep-edge, fillet, angled-extrusion and
 * image-gallery components through a scripted HostRun, then compares their outputs, runtime
 * messages, drawing log or baked Rhino objects with expected text. Each theory splits its
 * semicolon-separated input text into "name value" strings for Job, which places the component as
 * "c" and sets or wires each input. Outputs then formats only as many outputs as the expected
 * string names, so the two texts can be compared as whole strings. The gallery facts add Pump, to
 * wait for images that load in the background, and WithEditor, which drives the editor dialog from
 * a timer while it is open.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Grasshopper.Kernel;
using Rhino;
using Xunit;

namespace CSharp.Tests
{
    /// <summary>Part 001's analysis, dimension, Brep edge and gallery jobs, run through the host.</summary>
    public class CurveAnalysisTests
    {
        /// <summary>
        /// A closed 2 by 2 square in the XY plane whose last point repeats the first. Many cases
        /// append it to input text with "+", so it stays in the brace point format that set
        /// commands take.
        /// </summary>
        const string Square = "{0,0,0} {2,0,0} {2,2,0} {0,2,0} {0,0,0}";

        /// <summary>Places component "c" of the class and sets its inputs ("name text"); "@circle r" wires a circle of radius r from part 001's circle job.</summary>
        static HostRun Job(string cls, params string[] inputs)
        {
            // Every helper call and assertion below addresses the component under test by the id
            // "c".
            var run = new HostRun().Do("place c " + cls);
            foreach (var input in inputs)
            {
                // A limit of 2 keeps everything after the first space as the value, so "C {0,0,0}
                // {2,0,0}" gives the name "C" and the value "{0,0,0} {2,0,0}" with its inner
                // spaces kept.
                var parts = input.Split(new[] { ' ' }, 2);
                // "@circle " is 8 characters long, so Substring(8) turns "@circle 2" into the
                // radius "2". The circle is placed as "ci" and wired into input parts[0] of c
                // instead of being set as text.
                if (parts[1].StartsWith("@circle "))
                    run.Do("place ci CurveComponents.Component_Circle", "set ci.R " + parts[1].Substring(8), $"wire ci.C c.{parts[0]}");
                else run.Do($"set c.{parts[0]} {parts[1]}");
            }
            // The run is returned so callers can chain further Do commands on it, as several facts
            // do.
            return run;
        }

        /// <summary>The outputs that the expected text names: outputs split by " ; ", items by " | ", "*" for an output not checked.</summary>
        static string Outputs(HostRun run, string expected) =>
            string.Join(" ; ", expected.Split(new[] { " ; " }, StringSplitOptions.None).Select((e, i) => e == "*" ? e : string.Join(" | ", run.Out("c", i))));

        /// <summary>
        /// Worked case: the line {0,0,0} to {3,4,0} has length 5 and domain 0 To 5, so t 2.5 gives
        /// {1.5, 2, 0} with unit tangent (3,4)/5 = {0.6, 0.8, 0}. For PointInRegion, 2 means
        /// inside, 1 means on the edge ({2,1,0}) and 0 means outside, and {9,9,5} is reported at
        /// {9, 9, 0}. "*" entries, as for CurveDepth, leave those outputs unchecked.
        /// </summary>
        [Theory]
        [InlineData("AnalysisComponents.Component_EndPoints", "C 0,0,0,3,4,0", "{0, 0, 0} ; {3, 4, 0}")]
        [InlineData("AnalysisComponents.Component_CurveMidPoint", "C 0,0,0,3,4,0", "{1.5, 2, 0}")]
        [InlineData("AnalysisComponents.Component_Length", "C 0,0,0,3,4,0", "5")]
        [InlineData("AnalysisComponents.Component_EvaluateCurve", "C 0,0,0,3,4,0; t 2.5", "{1.5, 2, 0} ; {0.6, 0.8, 0} ; 0")]
        [InlineData("AnalysisComponents.Component_EvaluateCurve", "C {0,0,0} {2,0,0} {2,2,0}; t 1", "{2, 0, 0} ; {0, 1, 0} ; 1.570796327")]
        [InlineData("AnalysisComponents.Component_CurveCurvature", "C @circle 2; t 0", "{2, 0, 0} ; {-0.5, 0, 0}")]
        [InlineData("AnalysisComponents.Component_Closed", "C @circle 2", "True ; False")]
        [InlineData("AnalysisComponents.Component_Closed", "C 0,0,0,3,4,0", "False ; False")]
        [InlineData("AnalysisComponents.Component_Planar", "C @circle 2", "True ; O:{2, 0, 0} Z:{0, 0, 1} ; 0")]
        [InlineData("AnalysisComponents.Component_PointInRegion", "P 1,1,0; C " + Square, "2 ; {1, 1, 0}")]
        [InlineData("AnalysisComponents.Component_PointInRegion", "P 9,9,5; C " + Square, "0 ; {9, 9, 0}")]
        [InlineData("AnalysisComponents.Component_PointInRegion", "P 2,1,0; C " + Square, "1")]
        [InlineData("AnalysisComponents.Component_PointInRegions", "P 5,5,0; C " + Square + " | {4,4,0} {6,4,0} {6,6,0} {4,6,0} {4,4,0}", "2 ; 1 ; {5, 5, 0}")]
        [InlineData("AnalysisComponents.Component_PointInRegions", "P 9,9,0; C " + Square, "0 ; -1")]
        [InlineData("AnalysisComponents.Component_PolygonCenterPoint", "P " + Square, "{1, 1, 0} ; {1, 1, 0} ; {1, 1, 0}")]
        [InlineData("AnalysisComponents.Component_PolygonCenterPoint", "P {0,0,0} {4,0,0} {0,3,0} {0,0,0}", "{1.333333333, 1, 0} ; {1.5, 1, 0} ; {1.333333333, 1, 0}")]
        [InlineData("AnalysisComponents.Component_CurveClosestPoint", "P 3,5,0; C 0,0,0,10,0,0", "{3, 0, 0} ; 3 ; 5")]
        [InlineData("AnalysisComponents.Component_DeconstructArc", "A @circle 2", "O:{0, 0, 0} Z:{0, 0, 1} ; 2 ; 0 To 6.283185307")]
        [InlineData("AnalysisComponents.Component_DeconstructRectangle", "R 0,0,3,2", "O:{0, 0, 0} Z:{0, 0, 1} ; 0 To 3 ; 0 To 2")]
        [InlineData("AnalysisComponents.Component_CurveTorsion", "C @circle 2; t 0", "{2, 0, 0} ; 0")]
        [InlineData("AnalysisComponents.Component_CurveDiscontinuity", "C {0,0,0} {2,0,0} {2,2,0} {0,2,0}", "{0, 0, 0} | {2, 0, 0} | {2, 2, 0} | {0, 2, 0} ; 0 | 1 | 2 | 3")]
        [InlineData("AnalysisComponents.Component_CurveDiscontinuity", "C " + Square + "; L 2", "{2, 0, 0} | {2, 2, 0} | {0, 2, 0} ; 1 | 2 | 3")]
        [InlineData("AnalysisComponents.Component_CurveDomain", "C 0,0,0,3,4,0", "Line Curve (L:5) {0, 0, 0} to {3, 4, 0} ; 0 To 5")]
        [InlineData("AnalysisComponents.Component_CurveSegmentLengths", "C {0,0,0} {2,0,0} {2,3,0} {0,3,0}", "2 ; 0 To 1 ; 3 ; 1 To 2")]
        [InlineData("AnalysisComponents.Component_CurveSegmentLengths", "C {2,0,0} {5,0,0} {4,2,0} {1,2,0} {0,0,0} {2,0,0}", "2.236067977 ; 1 To 2 ; 5 ; 4 To 1")]
        [InlineData("AnalysisComponents.Component_LengthDomain", "C 0,0,0,3,4,0; D 1 To 3", "2")]
        [InlineData("AnalysisComponents.Component_LengthDomain", "C 0,0,0,3,4,0; D 3 To 1", "-2")]
        [InlineData("AnalysisComponents.Component_LengthParameter", "C 0,0,0,3,4,0; P 1", "1 ; 4")]
        [InlineData("AnalysisComponents.Component_ArcLengthPoint", "C 0,0,0,3,4,0; L 0.2", "{0.6, 0.8, 0} ; {0.6, 0.8, 0} ; 1")]
        [InlineData("AnalysisComponents.Component_ArcLengthPoint", "C 0,0,0,3,4,0; L 4; N false", "{2.4, 3.2, 0} ; {0.6, 0.8, 0} ; 4")]
        [InlineData("AnalysisComponents.Component_CurveSide", "C {0,0,0} {10,0,0} {10,10,0}; P 3,5,0", "-1 ; True ; False")]
        [InlineData("AnalysisComponents.Component_CurveSide", "C 0,0,0,10,0,0; P 3,-5,0; Pl 0,0,0", "1 ; False ; True")]
        [InlineData("AnalysisComponents.Component_CurveProximity", "A 0,0,0,10,0,0; B 0,3,0,10,5,0", "{0, 0, 0} ; {0, 3, 0} ; 3")]
        [InlineData("AnalysisComponents.Component_CurveExtremes", "C {0,0,0} {2,0,3} {4,0,-1}", "{2, 0, 3} ; {4, 0, -1}")]
        [InlineData("AnalysisComponents.Component_CurveNearestObject", "C 0,0,0,10,0,0; G 3,5,0 | 5,-2,0 | 0,8,0,10,9,0", "{5, 0, 0} ; {5, -2, 0} ; 1")]
        [InlineData("AnalysisComponents.Component_ControlPoints", "C {0,0,0} {2,0,0} {2,2,0}", "{0, 0, 0} | {2, 0, 0} | {2, 2, 0} ; 1 | 1 | 1 ; 0 | 1 | 2")]
        [InlineData("AnalysisComponents.Component_ControlPolygon", "C {0,0,0} {2,0,0} {2,2,0}", "Polyline Curve (L:4) {0, 0, 0} to {2, 2, 0} ; {0, 0, 0} | {2, 0, 0} | {2, 2, 0}")]
        [InlineData("AnalysisComponents.Component_ExplodeCurve", "C " + Square, "Line Curve (L:2) {0, 0, 0} to {2, 0, 0} | Line Curve (L:2) {2, 0, 0} to {2, 2, 0} | Line Curve (L:2) {2, 2, 0} to {0, 2, 0} | Line Curve (L:2) {0, 2, 0} to {0, 0, 0} ; {0, 0, 0} | {2, 0, 0} | {2, 2, 0} | {0, 2, 0} | {0, 0, 0}")]
        [InlineData("AnalysisComponents.Component_ExplodeCurve", "C " + Square + "; R false", "Polyline Curve (L:8) {0, 0, 0} to {0, 0, 0} ; {0, 0, 0} | {0, 0, 0}")]
        [InlineData("AnalysisComponents.Component_CurveDerivatives", "C @circle 2; t 0", "{2, 0, 0} ; {0, 2, 0}")]
        [InlineData("AnalysisComponents.Component_CurveDepth", "C @circle 2", "* ; 4 ; * ; 4")]
        // obsolete versions, still placed and solved like the current ones
        [InlineData("AnalysisComponents.Component_ArcCenterPoint", "A @circle 2", "{0, 0, 0} ; 2")]
        [InlineData("AnalysisComponents.Component_Closed_OBSOLETE", "C " + Square, "True")]
        [InlineData("AnalysisComponents.Component_ControlPoints_OBSOLETE", "C 0,0,0,3,4,0", "{0, 0, 0} | {3, 4, 0} ; 1 | 1")]
        [InlineData("AnalysisComponents.Component_CurveDerivatives_OBSOLETE", "C @circle 2; t 0; N 2", "{2, 0, 0} ; {2, 0, 0} | {0, 2, 0} | {-2, 0, 0}")]
        [InlineData("AnalysisComponents.Component_CurveDomain_OBSOLETE", "C 0,0,0,3,4,0", "0 To 5")]
        [InlineData("AnalysisComponents.Component_EvaluateCurve_OBSOLETE", "C 0,0,0,3,4,0; t 2.5", "{1.5, 2, 0} ; {0.6, 0.8, 0}")]
        [InlineData("AnalysisComponents.Component_EvaluateCurve_OBSOLETE_AS_WELL", "C 0,0,0,3,4,0; t 2.5", "{1.5, 2, 0} ; {0.6, 0.8, 0} ; 2.5")]
        [InlineData("AnalysisComponents.Component_PointInRegion_OBSOLETE", "P 1,1,0; C " + Square, "1 ; {1, 1, 0}")]
        [InlineData("AnalysisComponents.Component_PolygonCenterPoint_OBSOLETE", "P {0,0,0} {4,0,0} {0,3,0} {0,0,0}", "{1.333333333, 1, 0}")]
        [InlineData("AnalysisComponents.Component_PolygonCenterPoint_OBSOLETE_AS_WELL", "P {0,0,0} {4,0,0} {0,3,0} {0,0,0}", "{1.333333333, 1, 0} ; {1.5, 1, 0}")]
        public void AnalysisJobsCompute(string cls, string inputs, string expected)
        {
            // The text is split on ';' and each piece trimmed, so "C 0,0,0,3,4,0; t 2.5" becomes
            // "C 0,0,0,3,4,0" and "t 2.5". Several items for one input are separated by " | "
            // inside a piece.
            var run = Job(cls, inputs.Split(';').Select(s => s.Trim()).ToArray());
            // Warnings and remarks may still be present; only runtime errors on c fail the case.
            Assert.Empty(run.Messages("c", GH_RuntimeMessageLevel.Error));
            // The whole joined string is compared, so output order, item order and number text
            // (such as 1.333333333 with nine decimals) must all match.
            Assert.Equal(expected, Outputs(run, expected));
        }

        [Fact]
        public void CurveNearestObjectFindsTheNearestPointOfABrep()
        {
            // The line runs from the origin to {10,10,0}, and the box spans x 6..8, y 0..2 and z
            // -1..1. Its nearest point {6, 2, 0} projects onto the line at {4, 4, 0}, a distance
            // of 2√2. Index 0 is expected because the Brep is the only object given.
            const string expected = "{4, 4, 0} ; {6, 2, 0} ; 0";
            // The Brep needs its own Param_Brep wired into G, because Job only sets text values or
            // wires circles.
            var run = Job("AnalysisComponents.Component_CurveNearestObject", "C 0,0,0,10,10,0").Do("place b Param_Brep", "set b 6,0,-1,8,2,1", "wire b c.G");
            Assert.Equal(expected, Outputs(run, expected));
        }
        /// <summary>
        /// Each case names the level and the exact localized message. The obsolete EvaluateCurve
        /// reports an out-of-domain t as an English Remark, while the current one raises a Warning.
        /// For the curvature case, the message text carries the parameter 1 after its colon.
        /// </summary>
        [Theory]
        [InlineData("AnalysisComponents.Component_PointInRegion", "P 1,1,0; C {0,0,0} {2,0,0} {2,2,0}", GH_RuntimeMessageLevel.Warning, "曲线点关系不能确定。")]
        [InlineData("AnalysisComponents.Component_PointInRegion_OBSOLETE", "P 1,1,0; C {0,0,0} {2,0,0} {2,2,0}", GH_RuntimeMessageLevel.Warning, "曲线点关系不能确定。")]
        [InlineData("AnalysisComponents.Component_EvaluateCurve", "C 0,0,0,3,4,0; t 7", GH_RuntimeMessageLevel.Warning, "参数在曲线区间之外，结果可能是不可预知的。")]
        [InlineData("AnalysisComponents.Component_EvaluateCurve_OBSOLETE", "C 0,0,0,3,4,0; t 7", GH_RuntimeMessageLevel.Remark, "Parameter is outside the curve domain, results may be unpredictable")]
        [InlineData("AnalysisComponents.Component_ArcLengthPoint", "C 0,0,0,3,4,0; L -0.1", GH_RuntimeMessageLevel.Warning, "归一化长度不能小于零。")]
        [InlineData("AnalysisComponents.Component_ArcLengthPoint", "C 0,0,0,3,4,0; L 1.5", GH_RuntimeMessageLevel.Warning, "归一化长度不能大于一。")]
        [InlineData("AnalysisComponents.Component_ArcLengthPoint", "C 0,0,0,3,4,0; L -1; N false", GH_RuntimeMessageLevel.Warning, "长度系数不能小于零。")]
        [InlineData("AnalysisComponents.Component_ArcLengthPoint", "C 0,0,0,3,4,0; L 6; N false", GH_RuntimeMessageLevel.Warning, "长度系数不能大于此曲线的长度。")]
        [InlineData("AnalysisComponents.Component_CurveDiscontinuity", "C 0,0,0,3,4,0; L 4", GH_RuntimeMessageLevel.Warning, "无效的不连续级别。允许值为：1，2，3")]
        [InlineData("AnalysisComponents.Component_CurveCurvature", "C 0,0,0,3,4,0; t 1", GH_RuntimeMessageLevel.Warning, "此处的曲率为无限:1")]
        [InlineData("AnalysisComponents.Component_CurveDepth", "C {0,0,0} {2,0,0} {2,2,0} {0,2,3}", GH_RuntimeMessageLevel.Error, "仅平面曲线具有合理的深度度量。")]
        [InlineData("AnalysisComponents.Component_PolygonCenterPoint", "P {0,0,0} {2,0,0} {2,2,0}", GH_RuntimeMessageLevel.Error, "非封闭多边形的面积质心无法被计算")]
        [InlineData("AnalysisComponents.Component_PolygonCenterPoint", "P @circle 1", GH_RuntimeMessageLevel.Warning, "无法将输入曲线转换为多重直线")]
        [InlineData("AnalysisComponents.Component_PolygonCenterPoint_OBSOLETE", "P @circle 1", GH_RuntimeMessageLevel.Warning, "无法将输入曲线转换为多重直线")]
        [InlineData("AnalysisComponents.Component_CurveDerivatives_OBSOLETE", "C 0,0,0,3,4,0; t 1; N 0", GH_RuntimeMessageLevel.Error, "You must supply a positive derivative count")]
        public void AnalysisJobsReportWhatTheyReject(string cls, string inputs, GH_RuntimeMessageLevel level, string message)
        {
            // There is no error check here, because several cases expect their message at the
            // Error level.
            var run = Job(cls, inputs.Split(';').Select(s => s.Trim()).ToArray());
            // Only membership is checked, so other messages at the same level do not fail a case.
            Assert.Contains(message, run.Messages("c", level));
        }

        [Fact]
        public void PlanarFitsAPlaneToACurveOffItsPlane()
        {
            // The third point {1,1,1} lifts the polyline out of z = 0, so output 0 must be False.
            var run = Job("AnalysisComponents.Component_Planar", "C {0,0,0} {1,0,0} {1,1,1} {0,1,0}");
            Assert.Equal("False", run.Out("c", 0)[0]);
            // Only a lower bound on the deviation in output 2 is checked, not its exact value.
            Assert.True(double.Parse(run.Out("c", 2)[0]) > 0.1);
        }

        [Fact]
        public void CurveDomainGivesTheCurveANewDomain()
        {
            // With D 0 To 1, output 1 of c still reports the input curve's domain 0 To 5. Output C
            // is the reparameterized curve, which the obsolete component d then reads as 0 To 1.
            var run = Job("AnalysisComponents.Component_CurveDomain", "C 0,0,0,3,4,0", "D 0 To 1")
                .Do("place d AnalysisComponents.Component_CurveDomain_OBSOLETE", "wire c.C d.C");
            Assert.Equal(new[] { "0 To 5" }, run.Out("c", 1));
            Assert.Equal(new[] { "0 To 1" }, run.Out("d", 0));
        }

        [Fact]
        public void DerivativesTakeMoreOutputsAndKeepThemInCopies()
        {
            // The derivatives of 2(cos t, sin t) at t 0 are {0,2,0}, {-2,0,0} and {0,-2,0}. Two
            // inserted outputs therefore make output 3 the third derivative, {0, -2, 0}.
            var run = Job("AnalysisComponents.Component_CurveDerivatives", "C @circle 2", "t 0").Do("insert c output", "insert c output");
            // The outputs start as "P" and "1", as in the AnalysisJobsCompute case, and each
            // insert adds the next derivative order as a nickname.
            Assert.Equal(new[] { "P", "1", "2", "3" }, run["c"].Params.Output.Select(p => p.NickName));
            Assert.Equal(new[] { "{0, -2, 0}" }, run.Out("c", 3));
            // Four more inserts must throw at some point. The assertion does not pin down after
            // how many inserts the limit is reached.
            Assert.Throws<InvalidOperationException>(() => run.Do("insert c output", "insert c output", "insert c output", "insert c output"));
            // The copy d is wired to the same circle and given t 0 before its output count is
            // compared with c.
            run.Do("copy d c", "wire ci.C d.C", "set d.t 0");
            // Equal counts show that the inserted outputs carry over into the copy.
            Assert.Equal(run["c"].Params.Output.Count, run["d"].Params.Output.Count);
            // SetupTooltip fills the event args' Description, which is compared with the exact
            // localized note, newline included.
            var tip = new Grasshopper.GUI.GH_TooltipDisplayEventArgs();
            ((Grasshopper.Kernel.Attributes.GH_ComponentAttributes)run["c"].Attributes).SetupTooltip(PointF.Empty, tip);
            Assert.Equal("注意:视窗中的导数向量\n仅指示方向,而非程度。", tip.Description);
            // "draw c" records the drawing into run.Log. A dot labelled '3' shows that the extra
            // output is drawn as well.
            run.Do("draw c");
            Assert.Contains("dot '3' at", run.Log.ToString());
        }

        [Fact]
        public void ArcLengthPointTakesItsLengthFromInitCode()
        {
            var run = Job("AnalysisComponents.Component_ArcLengthPoint", "C 0,0,0,3,4,0");
            ((IGH_InitCodeAware)run["c"]).SetInitCode("0.5");
            // The component is expired before NewSolution(false), so it solves again with the init
            // code. A normalized length of 0.5 on the 5-long line gives 2.5 × (0.6, 0.8) = {1.5,
            // 2, 0}.
            run["c"].ExpireSolution(false);
            run.Host.Document.NewSolution(false);
            Assert.Equal(new[] { "{1.5, 2, 0}" }, run.Out("c", 0));
        }

        [Fact]
        public void UpgradersSwapInTheNewComponentsWithTheirExtraOutput()
        {
            // Three obsolete components are placed so that each can be passed to its upgrader.
            var run = new HostRun().Do("place a AnalysisComponents.Component_Closed_OBSOLETE", "place b AnalysisComponents.Component_PolygonCenterPoint_OBSOLETE",
                "place d AnalysisComponents.Component_PolygonCenterPoint_OBSOLETE_AS_WELL");
            // Upgrade takes the old object and the document. Its result is cast to IGH_Component
            // to read the outputs, and the closed test gains a P output beside C.
            var closed = (IGH_Component)new AnalysisComponents.Upgrade_ClosedComponent().Upgrade(run["a"], run.Host.Document);
            Assert.IsType<AnalysisComponents.Component_Closed>(closed);
            Assert.Equal(new[] { "C", "P" }, closed.Params.Output.Select(p => p.NickName));
            // Only the nicknames are checked for this upgrader's result, not its type.
            var centre = (IGH_Component)new AnalysisComponents.Upgrade_PolygonCenterComponent().Upgrade(run["b"], run.Host.Document);
            Assert.Equal(new[] { "C", "Ce" }, centre.Params.Output.Select(p => p.NickName));
            // The second upgrader yields the current component with the three outputs Cv, Ce and
            // Ca, matching the three values in the current PolygonCenterPoint cases.
            var centre2 = (IGH_Component)new AnalysisComponents.Upgrade_PolygonCenterComponent2().Upgrade(run["d"], run.Host.Document);
            Assert.IsType<AnalysisComponents.Component_PolygonCenterPoint>(centre2);
            Assert.Equal(new[] { "Cv", "Ce", "Ca" }, centre2.Params.Output.Select(p => p.NickName));
        }
        /// <summary>
        /// Read by the cases below as the box between {0,0,0} and {2,1,3}, with edges indexed 0 to
        /// 11. The 1-long edges along Y are 0, 2, 5 and 7, and the 3-long vertical edges are 8 to
        /// 11.
        /// </summary>
        const string Box = "0,0,0,2,1,3";

        /// <summary>
        /// Worked cases: lengths from 2.5 to 3.5 select the vertical edges 8 to 11. With R false,
        /// edges 2 and 7 drop out; the first direction case shows they run toward -Y. The points
        /// case lists, per edge, which points it touches ("0,1" for edge 3 touching both), and V 2
        /// keeps only that edge. An empty output shows as nothing between " ; " separators.
        /// </summary>
        [Theory]
        [InlineData("FilletEdgeComponents.EdgesByLengthComponent", "B " + Box + "; L- 2.5; L+ 3.5", "* ; 8 | 9 | 10 | 11")]
        [InlineData("FilletEdgeComponents.EdgesByLengthComponent", "B " + Box + "; L- 0; L+ 1.5", "* ; 0 | 2 | 5 | 7")]
        [InlineData("FilletEdgeComponents.EdgesByDirectionComponent", "B " + Box + "; D 0,1,0", "Line Curve (L:1) {0, 0, 0} to {0, 1, 0} | Line Curve (L:1) {2, 1, 0} to {2, 0, 0} | Line Curve (L:1) {2, 0, 3} to {2, 1, 3} | Line Curve (L:1) {0, 1, 3} to {0, 0, 3} ; 0 | 2 | 5 | 7 ; 0 | 0 | 0 | 0")]
        [InlineData("FilletEdgeComponents.EdgesByDirectionComponent", "B " + Box + "; D 0,1,0 | 0,0,1; R false", "* ; 0 | 5 | 8 | 10 | 11 ; 0 | 0 | 1 | 1 | 1")]
        [InlineData("FilletEdgeComponents.EdgesByConcavityComponent", "B " + Box, "0 | 1 | 2 | 3 | 4 | 5 | 6 | 7 | 8 | 9 | 10 | 11 ;  ; ")]
        [InlineData("FilletEdgeComponents.EdgesByLinearityComponent", "B " + Box, "* ; 0 | 1 | 2 | 3 | 4 | 5 | 6 | 7 | 8 | 9 | 10 | 11")]
        [InlineData("FilletEdgeComponents.EdgesByLinearityComponent", "B " + Box + "; L- 0.1", " ; ")]
        [InlineData("FilletEdgeComponents.EdgesByPointsComponent", "B " + Box + "; P 0,0,0 | 2,0,0", "* ; 0 | 2 | 3 | 8 | 9 ; 0 | 1 | 0,1 | 1 | 0")]
        [InlineData("FilletEdgeComponents.EdgesByPointsComponent", "B " + Box + "; P 0,0,0 | 2,0,0; V 2", "Line Curve (L:2) {2, 0, 0} to {0, 0, 0} ; 3 ; 0,1")]
        [InlineData("FilletEdgeComponents.EdgesFromFacesComponent", "B " + Box + "; P 1,0.5,0", "* ; 0 | 1 | 2 | 3")]
        [InlineData("FilletEdgeComponents.EdgesByClosednessComponent", "B " + Box, " ;  ; * ; 0 | 1 | 2 | 3 | 4 | 5 | 6 | 7 | 8 | 9 | 10 | 11")]
        [InlineData("FilletEdgeComponents.EdgesByClosednessComponent", "B " + Box + "; T true", " ;  ; * ; 0 | 1 | 2 | 3 | 4 | 5 | 6 | 7 | 8 | 9 | 10 | 11")]
        public void BrepEdgeSelections(string cls, string inputs, string expected)
        {
            // Inputs are split the same way as in AnalysisJobsCompute.
            var run = Job(cls, inputs.Split(';').Select(s => s.Trim()).ToArray());
            Assert.Empty(run.Messages("c", GH_RuntimeMessageLevel.Error));
            // As there, the whole joined output text must match.
            Assert.Equal(expected, Outputs(run, expected));
        }

        [Theory]
        [InlineData("S " + Box + "; E 0; R 0.2", GH_RuntimeMessageLevel.Warning, "倒角边操作失败。")]
        [InlineData("S " + Box + "; E 0; R 0.2; B 5; M -1", GH_RuntimeMessageLevel.Warning, "混接类型无效，假定为平滑混接。")]
        [InlineData("S " + Box + "; E 0; R 0.2; M -1", GH_RuntimeMessageLevel.Warning, "度量类型无效，假定为滚球。")]
        [InlineData("S " + Box + "; E 0; R 0.2 | 0.3", GH_RuntimeMessageLevel.Warning, "你不能指定比边索引更多的半径。")]
        [InlineData("S " + Box + "; E 0 | 99; R 0.2", GH_RuntimeMessageLevel.Warning, "边索引超过了brep的边数。")]
        [InlineData("S " + Box + "; E 0 | 0; R 0.2", GH_RuntimeMessageLevel.Remark, "边只能被倒角一次。")]
        [InlineData("S " + Box + "; E 0; R -1", GH_RuntimeMessageLevel.Remark, "负圆角半径将被忽略。")]
        [InlineData("S 2,3; E 0; R 0.2", GH_RuntimeMessageLevel.Remark, "外露边不能被倒角。")]
        [InlineData("S " + Box + "; E 0", GH_RuntimeMessageLevel.Warning, "至少需要一个半径。")]
        public void FilletEdgeChecksItsEdgesAndGivesTheBrepBackWhenTheKernelFails(string inputs, GH_RuntimeMessageLevel level, string message)
        {
            // Every case fillets edge 0 unless it lists more. The two-number S value "2,3" gives a
            // Brep other than the box for its own remark.
            var run = Job("FilletEdgeComponents.FilletEdgeComponent", inputs.Split(';').Select(s => s.Trim()).ToArray());
            Assert.Contains(message, run.Messages("c", level));
            // Exactly one item must remain on output 0, even when the input is rejected or the
            // kernel fails.
            Assert.Single(run.Out("c", 0));
        }

        /// <summary>
        /// The square has four segments and takes one angle per segment, so two angles give the
        /// count message, while 0 and 3.5 are rejected by value. The triangle without a repeated
        /// end point is open. Inputs that pass every check still fail where the faces are joined.
        /// </summary>
        [Theory]
        [InlineData("P " + Square + "; A 0.5 | 0.5 | 0.5 | 0.5", "无法将面组合到一个brep内。")]
        [InlineData("P {0,0,0} {4,0,0} {0,3,0} {0,0,0}; A 1 | 1 | 1", "无法将面组合到一个brep内。")]
        [InlineData("P {0,0,0} {4,0,0} {0,3,0}; A 1 | 1", "多重直线必须已封闭。")]
        [InlineData("P " + Square + "; A 0.5 | 0.5", "此角度数组必须包含每个多重直线对应的一个值。")]
        [InlineData("P " + Square + "; A 0.5 | 0.5 | 0 | 0.5", "不允许使用零或负角度。")]
        [InlineData("P " + Square + "; A 0.5 | 0.5 | 3.5 | 0.5", "角度太大。")]
        [InlineData("P " + Square + "; A 0.5 | 0.5 | 0.5 | 0.5; Ht 0", "顶高必须是显著的正数。")]
        [InlineData("P @circle 1; A 0.5", "此电池仅处理多重直线")]
        public void AngledExtrusionRejectsItsInputsOrFailsWhereTheKernelJoins(string inputs, string message)
        {
            var run = Job("FilletEdgeComponents.CutEdgesExtrusionComponent", inputs.Split(';').Select(s => s.Trim()).ToArray());
            // Comparing with a one-element array requires exactly one warning and no other.
            Assert.Equal(new[] { message }, run.Messages("c", GH_RuntimeMessageLevel.Warning));
        }
        /// <summary>
        /// Worked cases: A to B spans 5, drawn as "5.00". With B at {3,4,7}, the format {0:0.0} mm
        /// gives "5.0 mm", so the z offset does not change the value. A and B at x 1 and 4 measure
        /// 3.00 along the line. Serial points at x 1, 4 and 6 give 0, 3 and 5, measured from the
        /// first point. B on the -Y axis against A on +X gives 270°, and O 1 moves the full-circle
        /// arc from radius 2 to 3.
        /// </summary>
        [Theory]
        [InlineData("DimensionComponents.Component_AlignedDimension", "A 0,0,0; B 3,4,0", "3d text '5.00'")]
        [InlineData("DimensionComponents.Component_AlignedDimension", "A 0,0,0; B 3,4,7; T {0:0.0} mm", "3d text '5.0 mm'")]
        [InlineData("DimensionComponents.Component_LinearDimension", "L 0,-1,0,10,-1,0; A 1,0,0; B 4,3,0", "3d text '3.00'")]
        [InlineData("DimensionComponents.Component_LineDimension", "L 0,0,0,3,4,0", "3d text '5.00'")]
        [InlineData("DimensionComponents.Component_MarkerDimension", "L 1,2,3,4,6,3", "3d text 'Z=3.0'")]
        [InlineData("DimensionComponents.Component_SerialDimension", "L 0,-1,0,10,-1,0; P 1,0,0 | 4,3,0 | 6,0,0", "3d text '0.00'|3d text '3.00'|3d text '5.00'")]
        [InlineData("DimensionComponents.Component_AngularSimpleDimension", "C 0,0,0; A 1,0,0; B 0,2,0", "arc at {0, 0, 0} radius 1 angle 1.5707963267949|3d text '90.0°'")]
        [InlineData("DimensionComponents.Component_AngularSimpleDimension", "C 0,0,0; A 1,0,0; B 0,2,0; R true", "3d text '270.0°'")]
        [InlineData("DimensionComponents.Component_AngularCircleDimension", "C @circle 2; A 5,0,0; B 0,-5,0", "arc at {0, 0, 0} radius 2|3d text '270.0°'")]
        [InlineData("DimensionComponents.Component_AngularArcDimension", "A @circle 2; O 1", "arc at {0, 0, 0} radius 3 angle 6.28318530717959|3d text '360.0°'")]
        [InlineData("DimensionComponents.Component_AngularArcDimension", "A @circle 2; T {x}", "3d text '{x}'")]
        public void DimensionsDrawTheirMeasure(string cls, string inputs, string drawn)
        {
            var run = Job(cls, inputs.Split(';').Select(s => s.Trim()).ToArray()).Do("draw c");
            // Each "|" piece must appear in the log, but their order is not checked.
            foreach (var d in drawn.Split('|')) Assert.Contains("draw: " + d, run.Log.ToString());
            // Every dimension must also leave a valid clipping box after drawing.
            Assert.True(((GH_Component)run["c"]).ClippingBox.IsValid);
        }

        [Fact]
        public void DimensionsAndPointDisplaysBake()
        {
            // Baking goes into the active Rhino document, so one must exist while this runs.
            var doc = RhinoDoc.ActiveDoc;
            var run = Job("DimensionComponents.Component_AlignedDimension", "A 0,0,0", "B 3,4,0", "O 2")
                .Do("place l DimensionComponents.Component_PointListDisplay", "set l.P 0,0,0 | 1,0,0 | 2,0,0",
                    "place o DimensionComponents.Component_PointOrderDisplay", "set o.P 0,0,0 | 4,0,0 | 4,3,0");
            // ids collects the Guids of baked objects and is cleared between components, so each
            // check sees only that component's objects.
            var ids = new List<Guid>();
            ((GH_Component)run["c"]).BakeGeometry(doc, null, ids);
            // The aligned dimension bakes as a single TextEntity whose plain text is the formatted
            // length.
            Assert.Equal("5.00", ((Rhino.Geometry.TextEntity)doc.Objects.Find(ids.Single()).Geometry).PlainText);
            ids.Clear();
            ((GH_Component)run["l"]).BakeGeometry(doc, null, ids);
            // The point list bakes one TextDot per point, labelled with its index.
            Assert.Equal(new[] { "0", "1", "2" }, ids.Select(id => ((Rhino.Geometry.TextDot)doc.Objects.Find(id).Geometry).Text));
            ids.Clear();
            ((GH_Component)run["o"]).BakeGeometry(doc, null, ids);
            // Three ordered points bake two objects, one per consecutive pair, and each carries an
            // end arrowhead.
            Assert.Equal(2, ids.Count);
            Assert.All(ids, id => Assert.Equal(Rhino.DocObjects.ObjectDecoration.EndArrowhead, doc.Objects.Find(id).Attributes.ObjectDecoration));
        }

        [Fact]
        public void PointDisplaysDrawIndicesAndOrderAndWarnWithoutPoints()
        {
            // l is drawn twice. The first draw uses default settings and gives 2d text. The
            // second, after "set l.S 0.5", gives 3d text of height 0.5 placed off the point.
            var run = new HostRun().Do("place l DimensionComponents.Component_PointListDisplay", "set l.P 0,0,0 | 1,0,0", "draw l",
                "set l.S 0.5", "draw l", "place o DimensionComponents.Component_PointOrderDisplay", "set o.P 0,0,0 | 4,0,0 | 4,3,0", "draw o");
            var log = run.Log.ToString();
            Assert.Contains("draw: 2d text '1' at {1, 0, 0}", log);
            Assert.Contains("draw: 3d text '1' at {0.85, -0.25, 0} height 0.5", log);
            // the order is shown by a line from each point to the next and an arrow head on it, pointing on
            Assert.Contains("draw: line {0, 0, 0} to {4, 0, 0}", log);
            // The arrow head starts at {2.5,0,0}, just past the midpoint {2,0,0} of the first
            // segment, and runs back to {1.5,0.35,0}.
            Assert.Contains("draw: line {2.5, 0, 0} to {1.5, 0.35, 0}", log);
            // "set e.P" with no value leaves P empty. The warning is then raised on the input
            // parameter itself, not on the component.
            run.Do("place e DimensionComponents.Component_PointOrderDisplay", "set e.P");
            Assert.Contains("输入参数P收集失败", run["e"].Params.Input[0].RuntimeMessages(GH_RuntimeMessageLevel.Warning));
        }
        /// <summary>Waits until the condition holds (images arrive from worker threads through the editor window's thread).</summary>
        static void Pump(Func<bool> until)
        {
            // At most 250 polls of 20 ms each gives about 5 seconds. The final Assert turns a
            // timeout into a plain failure.
            for (int i = 0; i < 250 && !until(); i++) System.Threading.Thread.Sleep(20);
            Assert.True(until());
        }

        /// <summary>Double-clicks the object and, once its editor dialog shows, lets the action work the dialog's controls.</summary>
        static void WithEditor(HostRun run, string id, Action<OtherComponents.ImageGalleryEditor> action)
        {
            // A WinForms timer ticks on the thread that starts it. It is started through the
            // editor window below, so its ticks can reach the dialog that "open" shows.
            var timer = new Timer { Interval = 50 };
            timer.Tick += (s, e) =>
            {
                // Only a visible editor counts, so a form that is not yet shown is left for a
                // later tick.
                var form = Application.OpenForms.OfType<OtherComponents.ImageGalleryEditor>().FirstOrDefault(f => f.Visible);
                if (form == null) return;
                // The timer stops before the action runs, so the action cannot start again on a
                // later tick.
                timer.Stop();
                // Both actions below end by clicking OK or Cancel, which closes the dialog.
                action(form);
            };
            // The timer is started via Invoke so that it belongs to the editor window's thread.
            Grasshopper.Instances.DocumentEditor.Invoke(new Action(timer.Start));
            run.Do("open " + id);
            // The timer is disposed only once "open" has returned.
            timer.Dispose();
        }

        /// <summary>
        /// The search covers nested controls, and Single throws if the name is missing or appears
        /// twice.
        /// </summary>
        static T Find<T>(Form form, string name) where T : Control => (T)form.Controls.Find(name, true).Single();

        [Fact]
        public void GalleryTakesDroppedImagesAndAddressesFromItsEditorAndKeepsThemInCopies()
        {
            // This 12 by 8 local image has a red pixel at (1,1), which later identifies it in the
            // copy's editor.
            var file = HostRun.TempFile("pic.png");
            using (var bmp = new Bitmap(12, 8)) { bmp.SetPixel(1, 1, Color.Red); bmp.Save(file, System.Drawing.Imaging.ImageFormat.Png); }
            // The address is a file URI to a 7 by 5 image. Its width of 7 tells it apart from the
            // 12-wide local image.
            var web = new Uri(HostRun.TempFile("web.png")).AbsoluteUri;
            using (var bmp = new Bitmap(7, 5)) bmp.Save(new Uri(web).LocalPath, System.Drawing.Imaging.ImageFormat.Png);
            var run = new HostRun().Do("place g OtherComponents.ImageGallery");
            var gallery = (OtherComponents.ImageGallery)run.Host.Objects["g"];
            gallery.Attributes.PerformLayout();
            // Before any image arrives, the gallery lays out at 170 by 120.
            Assert.Equal(new SizeF(170, 120), gallery.Attributes.Bounds.Size);

            WithEditor(run, "g", form =>
            {
                var list = Find<ListView>(form, "LocalImageList");
                // The drop carries the PNG plus a ".txt" path. Only one local image remains in the
                // copy's editor later.
                var drop = new DragEventArgs(new DataObject(DataFormats.FileDrop, new[] { file, file + ".txt" }), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None);
                // OnDragEnter and OnDragDrop are protected members of Control, so they are raised
                // through reflection on the list.
                foreach (var raise in new[] { "OnDragEnter", "OnDragDrop" })
                    typeof(Control).GetMethod(raise, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(list, new object[] { drop });
                // The drop must end with Copy as its effect.
                Assert.Equal(DragDropEffects.Copy, drop.Effect);
                Find<TextBox>(form, "UrlsTextBox").Lines = new[] { web };
                // Unchecking local images makes the gallery cycle through the typed address
                // instead.
                Find<CheckBox>(form, "LocalImageCheckBox").Checked = false;
                form.CycleDelay = 5;
                Find<Button>(form, "btnOK").PerformClick();
            });
            // The delay and the source choice reach the gallery once OK is clicked.
            Assert.Equal(5, gallery.CycleDelay);
            Assert.False(gallery.UseLocalImages);
            // the next picture is the one at the typed address
            Pump(() => gallery.Image.Width == 7);
            gallery.Attributes.PerformLayout();
            // The layout width follows the image: 7 + 20 = 27.
            Assert.Equal(gallery.Image.Width + 20, gallery.Attributes.Bounds.Width);

            // The copy must keep the delay, the address and the local image.
            var copy = (OtherComponents.ImageGallery)run.Host.Copy("g2", "g");
            Assert.Equal(5, copy.CycleDelay);
            Pump(() => copy.Image.Width == 7);
            WithEditor(run, "g2", form =>
            {
                var images = form.GetImages();
                // The copy holds exactly one local image, identified by its red pixel.
                Assert.Equal(Color.Red.ToArgb(), Assert.Single(images).GetPixel(1, 1).ToArgb());
                Assert.Equal(new[] { web }, form.GetUrls());
                Assert.False(form.UseLocalImages);
                // Delete removes the selected image from the list
                Find<TabControl>(form, "DataTabs").SelectedIndex = 1;
                var list = Find<ListView>(form, "LocalImageList");
                list.Items[0].Selected = true;
                // OnKeyDown is protected, so Delete is raised through reflection on the selected
                // item.
                typeof(Control).GetMethod("OnKeyDown", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(list, new object[] { new KeyEventArgs(Keys.Delete) });
                Assert.Empty(form.GetImages());
                // Cancel closes the dialog; the deletion was only checked inside the editor.
                Find<Button>(form, "btnCancel").PerformClick();
            });
            // Both galleries' cycling timers are stopped, and DoEvents then handles any pending
            // window messages.
            gallery.StopTimer();
            copy.StopTimer();
            Application.DoEvents();
        }

        [Fact]
        public void TheListingShowsTheGalleryAndThePlaceholder()
        {
            var listing = new StringWriter();
            // Each listed line has the form class | name | nickname | category | subcategory, with
            // "hidden" or "obsolete" flags appended.
            Host.HostSession.List(listing);
            foreach (var line in new[] { "OtherComponents.ImageGallery | 图像画廊 | Gallery | Display | Graphs", "OtherComponents.LolCat | 哦，不！ | LolCat | 参数 | Util | hidden",
                "DimensionComponents.Component_AlignedDimension | 对齐标注 | AlignDim | Display | Dimensions", "FilletEdgeComponents.CutEdgesExtrusionComponent | 按角度挤出 | ExtrAng | 曲面 | Freeform | hidden",
                "AnalysisComponents.Component_ArcCenterPoint | 中心 | Cen | 曲线 | Analysis | hidden | obsolete" })
                Assert.Contains(line, listing.ToString());
            var run = new HostRun().Do("place x OtherComponents.LolCat");
            run.Host.Objects["x"].Attributes.PerformLayout();
            // The LolCat placeholder lays out at a fixed 250 by 80.
            Assert.Equal(new SizeF(250, 80), run.Host.Objects["x"].Attributes.Bounds.Size);
        }
    }
}
