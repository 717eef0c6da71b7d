/*
 * Drives the AllaTo Grasshopper components from start to finish through HostRun, which takes
 * command lines such as place, set, wire, menu and copy, and checks what reaches the Tekla model
 * API. The helpers place a component and feed it persisted geometry through a wired parameter.
 * They also wait for background solving to finish and look each output object up again in the
 * model. That way the asserts see the model's current state, not the instance the component last
 * returned. The tests cover parts, rebars, assemblies, plugin components, catalog dialogs,
 * attribute builders, UDAs, the editor menu and the case with no model connection.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;
using Rhino.Geometry;
using Tekla.Structures.Model;
using Xunit;

namespace CSharp.Tests
{
    public class AllaToTests
    {
        /// <summary>
        /// Each call starts a fresh HostRun and applies the lines in order; Do returns the same
        /// run, so tests chain more commands onto it.
        /// </summary>
        static HostRun Run(params string[] lines) => new HostRun().Do(lines);

        // A creating component set to solve in the foreground, so each solution ends with its objects in the model.
        static string[] Place(string id, string cls) => new[] { $"place {id} AllaTo.Components.{cls}", $"menu {id} 在后台运行" };

        // Geometry held by a parameter wired to a component's input, as a user's referenced geometry would be.
        static T Feed<T>(HostRun run, string input, T p, params object[] data) where T : IGH_Param
        {
            // The data array is wrapped in a one-element object[] so Invoke passes it as the
            // single object[] argument instead of spreading it as the argument list. Finding the
            // method by reflection lets one call serve every parameter type T.
            p.GetType().GetMethod("SetPersistentData", new[] { typeof(object[]) }).Invoke(p, new object[] { data });
            // The parameter is added to the document before it is wired, so it can take part in
            // solutions as a source.
            run.Host.Document.AddObject(p, false);
            // The input is named as component.input, by index ("b.0") or by nickname ("i.G",
            // "d.M").
            run.Host.Param(input, false).AddSource(p);
            // The parameter is returned so a test can change its data later and expire it, as the
            // beam test does with its line.
            return p;
        }

        /// <summary>
        /// The lines are boxed into object[] because Feed passes its data on untyped.
        /// </summary>
        static Param_Line Line(HostRun run, string input, params Line[] lines) => Feed(run, input, new Param_Line(), lines.Cast<object>().ToArray());

        /// <summary>
        /// Searches everything the model holds now for the ID. Single throws when no object of type
        /// T has that ID, for example after a delete, which fails the test.
        /// </summary>
        static T Stored<T>(int id) where T : ModelObject => new Model().GetModelObjectSelector().GetAllObjects().Cast<ModelObject>().OfType<T>().Single(o => o.Identifier.ID == id);

        // What a component's output refers to, as the model holds it now.
        static T[] Made<T>(HostRun run, string id) where T : ModelObject =>
            run[id].Params.Output[0].VolatileData.AllData(true).Select(g => Stored<T>(((AllaTo.Types.TeklaModelObjectGoo)g).Value.Identifier.ID)).ToArray();

        /// <summary>
        /// Lets background work finish and reach the outputs before a test reads them.
        /// </summary>
        static void Settle(HostRun run)
        {
            // Checks every 100 ms, at most 50 times (about five seconds), while any creating
            // component is still solving. If the limit is reached it moves on anyway, and the
            // asserts that follow report the failure.
            for (int i = 0; i < 50 && run.Host.Document.Objects.OfType<AllaTo.Components.CreateModelObjectComponent>().Any(c => c.IsSolving); i++)
                System.Threading.Thread.Sleep(100);
            // One more solution lets the results of the finished background work show on the
            // outputs.
            run.Host.Document.NewSolution(false);
        }

        [Fact]
        public void SteelBeamFromALineIsInsertedThenModifiedInPlaceAndReinsertedWhenGone()
        {
            // Place switches the component to foreground solving, so every solve below has written
            // the beam before the asserts run.
            var run = Run(Place("b", "CreateSteelBeamComponent"));
            // The line is kept as persistent data on its own parameter so the test can replace it
            // later.
            var line = Line(run, "b.0", new Line(0, 0, 0, 6000, 0, 0));
            run.Do("set b.1 HEA300");
            Settle(run);
            var beam = Made<Beam>(run, "b").Single();
            Assert.Equal("HEA300", beam.Profile.ProfileString);
            Assert.Equal(6000, beam.EndPoint.X, 6);

            // The source gets a 3000 mm line and is expired. The new solution reruns the
            // component, and the same ID read back shows the beam was modified, not replaced.
            line.SetPersistentData(new Line(0, 0, 0, 3000, 0, 0));
            line.ExpireSolution(false);
            run.Host.Document.NewSolution(false);
            Settle(run);
            Assert.Equal(3000, Stored<Beam>(beam.Identifier.ID).EndPoint.X, 6);

            // Gone from the model: the next solution inserts a new one instead of modifying.
            Stored<Beam>(beam.Identifier.ID).Delete();
            // The menu command forces a recompute. With the stored beam deleted, the component has
            // to insert a new one, so the ID changes while the end stays at 3000.
            run.Do("menu b 重新计算");
            Settle(run);
            var again = Made<Beam>(run, "b").Single();
            Assert.NotEqual(beam.Identifier.ID, again.Identifier.ID);
            Assert.Equal(3000, again.EndPoint.X, 6);
        }

        [Fact]
        public void AnActionQueuedJustAsTheBackgroundRunnerFinishesStillRuns()
        {
            var actions = new AllaTo.Tools.ActionHandler();
            // 2000 rounds make it likely to hit the short window in which the runner that ran the
            // first action is winding down just as the second is queued.
            for (int i = 0; i < 2000; i++)
            {
                var first = new System.Threading.ManualResetEventSlim();
                var second = new System.Threading.ManualResetEventSlim();
                actions.Run(() => first.Set());
                // Waiting on the first action puts the second Run call inside that window. Two
                // seconds is the limit before an action counts as lost.
                bool ran = first.Wait(2000);
                // Queued while the runner that ran the first action is finishing.
                actions.Run(() => second.Set());
                // Checking both waits in one assert makes a failure name its iteration, whichever
                // action failed to run.
                Assert.True(ran && second.Wait(2000), "action " + i + " never ran");
            }
        }

        [Fact]
        public void InTheBackgroundTheBeamArrivesWithTheNextSolution()
        {
            // Placed without the menu toggle in Place, so the component keeps solving in the
            // background. The beam only shows on the output after Settle has waited and run the
            // next solution.
            var run = Run("place b AllaTo.Components.CreateSteelBeamComponent");
            Line(run, "b.0", new Line(0, 0, 0, 6000, 0, 0));
            run.Do("set b.1 HEA300");
            Settle(run);
            Assert.Equal("HEA300", Made<Beam>(run, "b").Single().Profile.ProfileString);
        }

        [Theory]
        [InlineData("CreateSteelColumnComponent", Beam.BeamTypeEnum.COLUMN, "HEA300")]
        [InlineData("CreateConcreteColumnComponent", Beam.BeamTypeEnum.COLUMN, "400*400")]
        [InlineData("CreateConcreteBeamComponent", Beam.BeamTypeEnum.BEAM, "400*600")]
        [InlineData("CreatePanelComponent", Beam.BeamTypeEnum.PANEL, "200")]
        public void ColumnsBeamsAndPanelsFromALine(string component, Beam.BeamTypeEnum type, string profile)
        {
            var run = Run(Place("c", component));
            // A vertical 3500 mm line at (1000, 2000). Each kind is checked for part type, profile
            // exactly as typed, and an end at Z 3500.
            Line(run, "c.0", new Line(1000, 2000, 0, 1000, 2000, 3500));
            run.Do("set c.1 " + profile);
            // No Settle is needed here: with foreground solving, the set command has already put
            // the part into the model.
            var part = Made<Beam>(run, "c").Single();
            Assert.Equal((type, profile, 3500.0), (part.Type, part.Profile.ProfileString, part.EndPoint.Z));
        }

        [Theory]
        [InlineData("CreatePlateComponent", "PL20")]
        [InlineData("CreateSlabComponent", "200")]
        public void PlatesAndSlabsFromAClosedPolylineReadBackByDeconstruct(string component, string profile)
        {
            var run = Run(Place("p", component));
            // The closed 2000 by 1000 square repeats its first point at the end. The plate is
            // expected to keep four contour points, and its boundary read back is
            // 2000+1000+2000+1000 = 6000 long.
            var square = new Polyline(new[] { new Point3d(0, 0, 0), new Point3d(2000, 0, 0), new Point3d(2000, 1000, 0), new Point3d(0, 1000, 0), new Point3d(0, 0, 0) });
            Feed(run, "p.0", new Param_Curve(), new PolylineCurve(square));
            // In wire, the first name is a source output and the second a target input, so the
            // creator's first output feeds the deconstructor.
            run.Do("set p.1 " + profile, "place d AllaTo.Components.DeconstructPlateComponent", "wire p.0 d.0");
            var plate = Made<ContourPlate>(run, "p").Single();
            Assert.Equal(4, plate.Contour.ContourPoints.Count);
            Assert.Equal(profile, plate.Profile.ProfileString);
            // Deconstructor output 1 holds the profile text.
            Assert.Equal(new[] { profile }, run.Out("d", 1));
            // Output 0 holds the boundary; ScriptVariable unwraps the goo to a Rhino Curve.
            var boundary = (Curve)((Grasshopper.Kernel.Types.IGH_Goo)run["d"].Params.Output[0].VolatileData.AllData(true).Single()).ScriptVariable();
            Assert.True(boundary.IsClosed);
            Assert.Equal(6000, boundary.GetLength(), 6);
        }

        [Fact]
        public void AnItemFromABoxHasAClosedMesh()
        {
            // A 1000 x 200 x 300 box is the item's geometry, placed by a 1000 mm line running up Z
            // from the origin.
            var run = Run("place bx Param_Box", "set bx 0,0,0,1000,200,300").Do(Place("i", "CreateSteelItemComponent")).Do("wire bx i.G", "set i.L 0,0,0,0,0,1000");
            Assert.NotEmpty(run.Out("i", 0));
            // The component warns with that text when the mesh it builds is open; a box must not
            // cause it.
            Assert.DoesNotContain(run.Messages("i", GH_RuntimeMessageLevel.Warning), m => m.Contains("Mesh not closed"));
            // Turned onto the line's direction and placed back along it, the box stands where it was, 0 to 300 high.
            run.Do("place d AllaTo.Components.DeconstructItemComponent", "wire i.0 d.0");
            // Bounding box of the item's mesh as read back. Rounding to six places absorbs
            // floating error from turning the box onto the line and back.
            var box = ((Grasshopper.Kernel.Types.GH_Mesh)run["d"].Params.Output[0].VolatileData.AllData(true).Single()).Value.GetBoundingBox(true);
            Assert.Equal((0.0, 300.0), (Math.Round(box.Min.Z, 6), Math.Round(box.Max.Z, 6)));
        }

        [Fact]
        public void AShapeThatNowMatchesAnotherHandsItsItemsToThatShape()
        {
            // Shape s starts as the 1000 x 200 x 300 box named _MOVED, and shape o as a 100 mm
            // cube named _KEPT.
            var run = Run("place bx Param_Box", "set bx 0,0,0,1000,200,300", "place s AllaTo.Components.CreateShapeComponent", "wire bx s.G", "set s.N _MOVED",
                "place bx2 Param_Box", "set bx2 0,0,0,100,100,100", "place o AllaTo.Components.CreateShapeComponent", "wire bx2 o.G", "set o.N _KEPT");
            // The item uses profile _MOVED along a 2000 mm line.
            run.Do(Place("it", "CreateSteelItemComponent")).Do("set it.L 0,0,0,2000,0,0", "set it.Pr _MOVED");
            var item = Made<Tekla.Structures.Model.Brep>(run, "it").Single();
            // Changing s's box into the same cube as o's makes the shapes match. s then outputs
            // _KEPT, and the stored item's profile follows it.
            run.Do("set bx 0,0,0,100,100,100");
            Assert.Equal(new[] { "_KEPT" }, run.Out("s", 0));
            Assert.Equal("_KEPT", Stored<Tekla.Structures.Model.Brep>(item.Identifier.ID).Profile.ProfileString);
        }

        [Fact]
        public void AReopenedComponentFindsItsBeamsThroughItsSavedGuidsAndModifiesThem()
        {
            var run = Run(Place("b", "CreateSteelBeam2PtComponent")).Do("set b.0 0,0,0", "set b.1 6000,0,0");
            var id = Made<Beam>(run, "b").Single().Identifier.ID;
            // A second host gets the same component object, as when a document is reopened. copy
            // makes b2 from it, and b2 must find the existing beam through the GUIDs it saved.
            var reopened = new HostRun();
            reopened.Host.Objects["b"] = run.Host.Objects["b"];
            reopened.Do("copy b2 b", "set b2.0 0,1000,0", "set b2.1 6000,1000,0");
            Settle(reopened);
            var beam = Made<Beam>(reopened, "b2").Single();
            // The same ID with the start moved to Y 1000 shows the beam was modified, not inserted
            // again.
            Assert.Equal(id, beam.Identifier.ID);
            Assert.Equal(1000, beam.StartPoint.Y, 6);
        }

        [Fact]
        public void TwoPointBeamsReadBackAsTheirLinesProfileAndLength()
        {
            var run = Run(Place("b", "CreateSteelBeam2PtComponent"));
            // Values separated by | are separate items, giving two beams: (0,0,0)-(6000,0,0) and
            // (0,3000,0)-(6000,3000,0).
            run.Do("set b.0 0,0,0 | 0,3000,0", "set b.1 6000,0,0 | 6000,3000,0", "set b.2 IPE300",
                "place d AllaTo.Components.DeconstructBeamComponent", "wire b.0 d.0",
                "place r AllaTo.Components.GetReportPropertyComponent", "wire b.0 r.0", "set r.1 LENGTH");
            Assert.Equal(new[] { (0.0, 6000.0), (3000.0, 6000.0) }, Made<Beam>(run, "b").Select(x => (x.StartPoint.Y, x.EndPoint.X)));
            // Lines read back print in Rhino's line-curve text, with length and both ends.
            Assert.Equal(new[] { "Line Curve (L:6000) {0, 0, 0} to {6000, 0, 0}", "Line Curve (L:6000) {0, 3000, 0} to {6000, 3000, 0}" }, run.Out("d", 0));
            Assert.Equal(new[] { "IPE300", "IPE300" }, run.Out("d", 1));
            // The LENGTH report property comes out as text, 6000 for each beam.
            Assert.Equal(new[] { "6000", "6000" }, run.Out("r", 0));
        }

        [Fact]
        public void ANullStartPointMakesNoBeamAndTheOtherPairsKeepTheirEnds()
        {
            var run = Run(Place("b", "CreateSteelBeam2PtComponent"));
            // The middle start point is null, so the middle pair (null, (6000,3000,0)) cannot make
            // a beam.
            Feed(run, "b.0", new Param_Point(), new Point3d(0, 0, 0), null, new Point3d(0, 6000, 0));
            Feed(run, "b.1", new Param_Point(), new Point3d(6000, 0, 0), new Point3d(6000, 3000, 0), new Point3d(6000, 6000, 0));
            // NewSolution(true) expires every object, so the component solves with both fed
            // inputs.
            run.Host.Document.NewSolution(true);
            // Only the first and third pairs make beams, starting at Y 0 and Y 6000. The third
            // beam ends at Y 6000, not at the end of the dropped pair.
            Assert.Equal(new[] { (0.0, 0.0), (6000.0, 6000.0) }, Made<Beam>(run, "b").Select(x => (x.StartPoint.Y, x.EndPoint.Y)));
        }

        [Fact]
        public void SingleRebarAndRebarGroupInAConcreteBeam()
        {
            var run = Run(Place("b", "CreateConcreteBeamComponent"));
            Line(run, "b.0", new Line(0, 0, 0, 6000, 0, 0));
            run.Do("set b.1 400*600");
            run.Do(Place("r", "CreateSingleRebarComponent")).Do("wire b.0 r.0");
            // A three-point bar inside the 400 x 600 beam, from Z 250 down to -250 and then along
            // to X 5900.
            Feed(run, "r.1", new Param_Curve(), new PolylineCurve(new[] { new Point3d(100, 0, 250), new Point3d(100, 0, -250), new Point3d(5900, 0, -250) }));
            // Two points on g.2 give the group's start and end, 100 and 5900 along X.
            run.Do(Place("g", "CreateRebarGroupComponent")).Do("wire b.0 g.0", "set g.2 100,0,0 | 5900,0,0");
            // Open square stirrup in the cross-section at X 100.
            Feed(run, "g.1", new Param_Curve(), new PolylineCurve(new[] { new Point3d(100, -150, -250), new Point3d(100, -150, 250), new Point3d(100, 150, 250), new Point3d(100, 150, -250) }));
            // Recomputes the beam after both rebar components are wired, so they solve with it as
            // father.
            run.Do("menu b 重新计算");
            var beam = Made<Beam>(run, "b").Single();
            var bar = Made<SingleRebar>(run, "r").Single();
            Assert.Equal(beam.Identifier.ID, bar.Father.Identifier.ID);
            Assert.Equal(3, bar.Polygon.Points.Count);
            // Size 12 and grade Undefined are the values expected when neither is given.
            Assert.Equal(("12", "Undefined"), (bar.Size, bar.Grade));
            var group = Made<RebarGroup>(run, "g").Single();
            Assert.Equal((100.0, 5900.0), (group.StartPoint.X, group.EndPoint.X));
            Assert.Equal((beam.Identifier.ID, "12"), (group.Father.Identifier.ID, group.Size));
        }

        // Each shape branch makes its own bars over its own range, whichever solver takes it.
        [Fact]
        public void EachRebarShapeKeepsItsOwnRange()
        {
            var square = new PolylineCurve(new[] { new Point3d(100, -150, -250), new Point3d(100, -150, 250), new Point3d(100, 150, 250), new Point3d(100, 150, -250) });
            RebarGroup[] Groups(Action<HostRun> shapes)
            {
                // Each call builds a fresh beam and group, applies the shape and range inputs,
                // recomputes, requires no errors, and returns the stored groups.
                var run = Run(Place("b", "CreateConcreteBeamComponent"));
                Line(run, "b.0", new Line(0, 0, 0, 6000, 0, 0));
                run.Do("set b.1 400*600").Do(Place("g", "CreateRebarGroupComponent")).Do("wire b.0 g.0");
                shapes(run);
                run.Do("menu b 重新计算");
                Assert.Empty(run.Messages("g", GH_RuntimeMessageLevel.Error));
                var made = run["g"].Params.Output[0].VolatileData.AllData(true).Select(g => ((AllaTo.Types.TeklaModelObjectGoo)g).Value);
                // Only RebarGroup objects are kept, each looked up again in the model.
                return made.OfType<RebarGroup>().Select(g => Stored<RebarGroup>(g.Identifier.ID)).ToArray();
            }

            // Without ranges, a branch after the square's that gives no polygon leaves the square its own range,
            // and a null first shape counts as no input even with a square after it.
            var line = new LineCurve(new Point3d(100, 0, 0), new Point3d(200, 0, 0));
            // A square and then a straight line, with no ranges, give one group that starts at the
            // square's own X of 100.
            Assert.Equal(100, Groups(run => Feed(run, "g.1", new Param_Curve(), square, line)).Single().StartPoint.X);
            // A null first shape with the square after it makes no group at all.
            Assert.Empty(Groups(run => Feed(run, "g.1", new Param_Curve(), null, square)));

            // An arc goes to the curved solver, the square after it to the group solver with the second range.
            var arc = new ArcCurve(new Arc(new Point3d(50, -150, 0), new Point3d(50, 0, 150), new Point3d(50, 150, 0)));
            var group = Groups(run =>
            {
                Feed(run, "g.1", new Param_Curve(), arc, square);
                // The arc comes first and the square second, so the square must use the second
                // range, 3000 to 5900.
                Line(run, "g.2", new Line(50, 0, 0, 2000, 0, 0), new Line(3000, 0, 0, 5900, 0, 0));
            }).Single();
            Assert.Equal((3000.0, 5900.0), (group.StartPoint.X, group.EndPoint.X));
        }

        [Fact]
        public void AssemblyOfTwoBeamsHasAMainPartAndOneSecondary()
        {
            var run = Run(Place("b", "CreateSteelBeam2PtComponent"));
            run.Do("set b.0 0,0,0 | 0,3000,0", "set b.1 6000,0,0 | 6000,3000,0");
            run.Do(Place("a", "CreateAssemblyComponent")).Do("wire b.0 a.0", "place d AllaTo.Components.DeconstructAssemblyComponent", "wire a.0 d.0");
            var beams = Made<Beam>(run, "b").Select(x => x.Identifier.ID).ToArray();
            var assembly = Made<Assembly>(run, "a").Single();
            // The first input beam becomes the main part; the second is the only secondary.
            Assert.Equal(beams[0], assembly.GetMainPart().Identifier.ID);
            Assert.Equal(new[] { beams[1] }, assembly.GetSecondaries().Cast<ModelObject>().Select(x => x.Identifier.ID));
            // Outputs 3 and 4 hold one and two items for this two-beam assembly.
            Assert.Equal((1, 2), (run.Out("d", 3).Length, run.Out("d", 4).Length));
            Assert.Equal(new[] { "ASSEMBLY" }, run.Out("d", 1));
        }

        [Fact]
        public void ACastUnitOfConcreteColumnsIsOfTheCastUnitType()
        {
            // Six numbers make a column line; two 3000 mm columns separated by |.
            var run = Run(Place("c", "CreateConcreteColumnComponent")).Do("set c.0 0,0,0,0,0,3000 | 5000,0,0,5000,0,3000");
            run.Do(Place("u", "CreateCastUnitComponent")).Do("wire c.0 u.0", "place d AllaTo.Components.DeconstructAssemblyComponent", "wire u.0 d.0");
            Assert.Equal(new[] { "CAST_UNIT" }, run.Out("d", 1));
        }

        [Fact]
        public void ComponentByCatalogNameWithTwoBeamsAsInputThenOneAttributeSet()
        {
            var run = Run(Place("b", "CreateSteelBeam2PtComponent"));
            run.Do("set b.0 0,0,0 | 0,3000,0", "set b.1 6000,0,0 | 6000,3000,0", "place i AllaTo.Components.ComponentInputComponent", "wire b.0 i.0");
            // k.0 takes the catalog name, k.2 one attribute written as name and value, and k.3 the
            // input built from both beams.
            run.Do(Place("k", "CreateComponentComponent")).Do("set k.0 LayoutPointPlugin", "set k.2 tpl 20", "wire i.0 k.3");
            var component = Made<Component>(run, "k").Single();
            int tpl = 0;
            // GetAttribute returns whether the attribute exists and writes its value through ref.
            Assert.True(component.GetAttribute("tpl", ref tpl));
            Assert.Equal(("LayoutPointPlugin", 20), (component.Name, tpl));
            var input = component.GetComponentInput().Cast<InputItem>().Single();
            // Both beams arrive as one input item whose data is a list of two.
            Assert.Equal(2, ((System.Collections.ArrayList)input.GetData()).Count);

            // Sets tpl on the existing component. Reading the stored component back gives 25, not
            // 20.
            run.Do("place s AllaTo.Components.SetComponentAttributeComponent", "wire k.0 s.0", "set s.1 tpl 25");
            Stored<Component>(component.Identifier.ID).GetAttribute("tpl", ref tpl);
            Assert.Equal(25, tpl);
        }

        [Fact]
        public void ComponentByCatalogNameWithOnePointAsInput()
        {
            var run = Run("place p Param_Point", "set p 100,200,0", "place i AllaTo.Components.ComponentInputComponent", "wire p i.0");
            run.Do(Place("k", "CreateComponentComponent")).Do("set k.0 LayoutPointPlugin", "wire i.0 k.3");
            var input = Made<Component>(run, "k").Single().GetComponentInput().Cast<InputItem>().Single();
            var point = (Tekla.Structures.Geometry3d.Point)input.GetData();
            // A single point becomes a one-point input item at (100, 200).
            Assert.Equal((InputItem.InputTypeEnum.INPUT_1_POINT, 100.0, 200.0), (input.GetInputType(), point.X, point.Y));
        }

        [Fact]
        public void DetailOnAColumnAtAPointReadsBackItsMainPartAndPoint()
        {
            var run = Run(Place("c", "CreateSteelColumnComponent")).Do("set c.0 0,0,0,0,0,3000");
            run.Do(Place("d", "CreateComponentComponent")).Do("set d.N BasePlate", "set d.P 0,0,0", "wire c.0 d.M");
            run.Do("place x AllaTo.Components.DeconstructComponentComponent", "wire d.0 x.0");
            // Output 5 gives the main part's kind and the detail point.
            Assert.Equal(new[] { "Column", "{0, 0, 0}" }, run.Out("x", 5));
        }

        [Fact]
        public void SeamOnABeamTakesItsPointsFromTheNPointsInput()
        {
            var run = Run(Place("b", "CreateSteelBeamComponent")).Do("set b.C 0,0,0,6000,0,0");
            run.Do(Place("s", "CreateComponentComponent")).Do("set s.N StiffenerSeam", "wire b.B s.M", "set s.P 1000,0,0 | 2000,0,0 | 3000,0,0");
            // The three points set on P become the seam's input polygon.
            Assert.Equal(3, Made<Seam>(run, "s").Single().GetInputPolygon().Points.Count);
        }

        [Theory]
        [InlineData("ProfileCatalogComponent", "HEA400", "open c")]
        [InlineData("MaterialCatalogComponent", "S355", "menu c Pick from catalog...")]
        public void CatalogsOutputWhatIsPickedInTheirDialogs(string component, string pick, string click)
        {
            var form = component.StartsWith("Profile") ? (Form)AllaTo.Catalog.Catalogs.ProfileCatalog : AllaTo.Catalog.Catalogs.MaterialCatalog;
            // When the dialog is shown, the pick is selected in its single combo box and OK is
            // clicked, as a user would.
            EventHandler pickAndAccept = (s, e) =>
            {
                var list = form.Controls.OfType<UserControl>().Single().Controls.OfType<ComboBox>().Single();
                list.SelectedItem = pick;
                form.Controls.OfType<Button>().Single(b => b.Text == "OK").PerformClick();
            };
            // The catalog forms are static, so the handler is attached only for this run.
            form.Shown += pickAndAccept;
            try
            {
                // The last command opens the dialog in the way given for each case.
                var run = Run("place c AllaTo.Components." + component, click);
                Assert.Equal(new[] { pick }, run.Out("c", 0));
            }
            finally { form.Shown -= pickAndAccept; }
        }

        // Each attribute builder's output, expanded again, gives back what was typed into it.
        [Theory]
        [InlineData("PartAttributesComponent", "ExpandPartAttributesComponent", "0=GIRDER;1=HEA200;2=S355", "0=GIRDER;1=HEA200;2=S355")]
        [InlineData("NumberingAttributesComponent", "ExpandNumberingAttributesComponent", "0=P;1=7;2=A;3=3", "0=P;1=7;2=A;3=3")]
        [InlineData("DeformingAttributesComponent", "ExpandDeformingAttributesComponent", "0=10;3=25;6=5", "0=10;3=25;6=5")]
        [InlineData("PositionComponent", "ExpandPositionComponent", "2=50", "0=MIDDLE;2=TOP;4=BEHIND;5=50")]
        public void AttributeBuildersExpandToWhatTheyWereGiven(string build, string expand, string given, string expected)
        {
            var run = Run("place a AllaTo.Components." + build, "place x AllaTo.Components." + expand, "wire a.0 x.0");
            // given and expected are index=value pairs separated by ";". Each given pair sets that
            // builder input, and each expected pair is read from that expander output.
            foreach (var kv in given.Split(';').Select(s => s.Split('='))) run.Do($"set a.{kv[0]} {kv[1]}");
            // The position case sets only input 2 to 50. The others come back as defaults, and the
            // 50 appears at output 5.
            foreach (var kv in expected.Split(';').Select(s => s.Split('=')))
                Assert.Equal(kv[1], run.Out("x", int.Parse(kv[0])).Single());
        }

        [Fact]
        public void UdaSetOnBeamsReadsBackByNameAndAsAll()
        {
            var run = Run(Place("b", "CreateSteelBeam2PtComponent"));
            // s.1 takes a UDA as its name followed by the quoted value.
            run.Do("set b.0 0,0,0 | 0,3000,0", "set b.1 6000,0,0 | 6000,3000,0",
                "place s AllaTo.Components.SetUDAComponent", "wire b.0 s.0", "set s.1 COMMENT \"hello\"",
                "place v AllaTo.Components.GetUDAValueComponent", "wire s.0 v.0", "set v.1 COMMENT",
                "place a AllaTo.Components.GetAllUDAsComponent", "wire s.0 a.0");
            Assert.Equal(new[] { "hello", "hello" }, run.Out("v", 0));
            // Each all-UDAs text must contain the pair exactly as typed.
            Assert.All(run.Out("a", 0), u => Assert.Contains("COMMENT \"hello\"", u));
        }

        [Fact]
        public void UdasBuiltAsTextReadBackWithTheirTypes()
        {
            // Names and values are given as | lists, and the menu item on u is clicked before the
            // expander is added.
            var run = Run("place u AllaTo.Components.ConstructUDAComponent", "set u.0 COMMENT | WIDTH | COUNT",
                "set u.1 top flange | 12.5 | 7", "menu u 合并UDAs");
            // The expander is wired to u's output directly through Host, not with a wire command.
            run.Do("place x AllaTo.Components.ExpandUDAsComponent").Host.Param("x.0", false).AddSource(run["u"].Params.Output[0]);
            // Setting the values again after wiring solves u with x downstream.
            run.Do("set u.1 top flange | 12.5 | 7");
            Assert.Equal(new[] { "COMMENT", "WIDTH", "COUNT" }, run.Out("x", 0));
            Assert.Equal(new[] { "top flange", "12.5", "7" }, run.Out("x", 1));
            // Types follow from the text: 12.5 as float, 7 as int, the rest as string.
            Assert.Equal(new[] { "string", "float", "int" }, run.Out("x", 2));
        }

        // Inputs the code rejects give its messages and make nothing.
        [Theory]
        [InlineData("CreateComponentComponent", "set c.0 NoSuchComponent", "ComponentItem type not supported: 0")]
        [InlineData("CreateSingleRebarComponent", "set c.1 100,0,0", "Unable to extract enough boundary points from supplied geometry.")]
        public void RejectedInputsGiveTheirMessages(string component, string input, string message)
        {
            var run = Run(Place("c", component)).Do(input);
            // Each rejected input must give exactly one error, with that text, and leave output 0
            // empty.
            Assert.Equal(message, run.Messages("c", GH_RuntimeMessageLevel.Error).Single());
            Assert.Empty(run.Out("c", 0));
        }

        [Fact]
        public void TheEditorMenuLocksRecomputesAndDeletesTheLinksComponents()
        {
            // Path into the editor's Tekla menu; each item name is appended to it below.
            var menu = "mainmenu " + AllaTo.GrasshopperUIModifier.TeklaMenuText + " > ";
            var run = Run(Place("b", "CreateSteelBeam2PtComponent")).Do("set b.0 0,0,0", "set b.1 6000,0,0",
                "place p AllaTo.Components.PartAttributesComponent", menu + "禁用Tekla组件");
            // This item locks every Tekla component, the attribute builder included.
            Assert.True(run["b"].Locked && run["p"].Locked);
            run.Do(menu + "启用Tekla组件");
            Assert.False(run["b"].Locked || run["p"].Locked);
            var id = Made<Beam>(run, "b").Single().Identifier.ID;
            // This item locks only object-creating components: the beam's output empties while the
            // builder stays unlocked.
            run.Do(menu + "禁用对象创建组件");
            Assert.True(run["b"].Locked && !run["p"].Locked);
            Assert.Empty(run.Out("b", 0));

            // Unlocks everything, then deletes from the model what the components made.
            run.Do(menu + "启用Tekla组件", menu + "删除Tekla中的所有对象");
            // The objects are deleted in the background; recomputing makes them again.
            bool Gone() => !new Model().GetModelObjectSelector().GetAllObjects().Cast<ModelObject>().Any(o => o.Identifier.ID == id);
            // Deletion runs in the background, so the test checks for up to five seconds before
            // asserting.
            for (int i = 0; i < 50 && !Gone(); i++) System.Threading.Thread.Sleep(100);
            Assert.True(Gone());
            run.Do(menu + "重算Tekla组件");
            Settle(run);
            // After the recompute the beam comes back with a new ID.
            Assert.NotEqual(id, Made<Beam>(run, "b").Single().Identifier.ID);
        }

        [Fact]
        public void WithoutTheModelTheComponentsSayThereIsNoConnection()
        {
            // With STANDIN_MODEL set to absent, a placed creating component must report one error
            // starting with the no-connection text.
            Environment.SetEnvironmentVariable("STANDIN_MODEL", "absent");
            // The variable is cleared in finally, so later tests reach the model whatever happens
            // here.
            try
            {
                var run = new HostRun().Do("place b AllaTo.Components.CreateSteelBeamComponent");
                Assert.StartsWith("Not connected to Tekla Structures", run.Messages("b", GH_RuntimeMessageLevel.Error).Single());
            }
            finally { Environment.SetEnvironmentVariable("STANDIN_MODEL", null); }
        }
    }
}
