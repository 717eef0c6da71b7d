using System;
using System.Linq;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;
using Rhino.Geometry;
using Tekla.Structures.Model;
using Xunit;

namespace CSharp.Tests
{
    public class AllaToTests
    {
        // A line typed into a line parameter and wired to the component's curve input.
        static Param_Line Line(HostRun run, string input, params Line[] lines)
        {
            var p = new Param_Line();
            p.SetPersistentData(lines.Cast<object>().ToArray());
            run.Host.Document.AddObject(p, false);
            run.Host.Param(input, false).AddSource(p);
            return p;
        }

        static T Stored<T>(int id) where T : ModelObject => new Model().GetModelObjectSelector().GetAllObjects().Cast<ModelObject>().OfType<T>().Single(o => o.Identifier.ID == id);

        static void Settle(HostRun run)
        {
            for (int i = 0; i < 50 && run.Host.Document.Objects.OfType<AllaTo.Components.CreateModelObjectComponent>().Any(c => c.IsSolving); i++)
                System.Threading.Thread.Sleep(100);
            run.Host.Document.NewSolution(false);
        }

        [Fact]
        public void SteelBeamFromALineIsInsertedThenModifiedInPlace()
        {
            Grasshopper.Instances.DocumentEditor = Grasshopper.Instances.DocumentEditor ?? new Grasshopper.GUI.GH_DocumentEditor();
            var run = new HostRun().Do("place b AllaTo.Components.CreateSteelBeamComponent");
            var line = Line(run, "b.0", new Line(0, 0, 0, 6000, 0, 0));
            run.Do("set b.1 HEA300");
            Settle(run);
            var beam = (Beam)((AllaTo.Types.TeklaModelObjectGoo)run["b"].Params.Output[0].VolatileData.AllData(true).Single()).Value;
            var stored = Stored<Beam>(beam.Identifier.ID);
            Assert.Equal("HEA300", stored.Profile.ProfileString);
            Assert.Equal(6000, stored.EndPoint.X, 6);

            line.SetPersistentData(new Line(0, 0, 0, 3000, 0, 0));
            line.ExpireSolution(false);
            run.Host.Document.NewSolution(false);
            Settle(run);
            Assert.Equal(3000, Stored<Beam>(beam.Identifier.ID).EndPoint.X, 6);
        }
    
        [Fact]
        public void UdasBuiltAsTextReadBackWithTheirTypes()
        {
            var run = new HostRun().Do("place u AllaTo.Components.ConstructUDAComponent", "set u.0 COMMENT | WIDTH",
                "set u.1 top flange | 12.5", "menu u 合并UDAs");
            run.Do("place x AllaTo.Components.ExpandUDAsComponent").Host.Param("x.0", false).AddSource(run["u"].Params.Output[0]);
            run.Do("set u.1 top flange | 12.5");
            Assert.Equal(new[] { "COMMENT", "WIDTH" }, run.Out("x", 0));
            Assert.Equal(new[] { "top flange", "12.5" }, run.Out("x", 1));
            Assert.Equal(new[] { "string", "float" }, run.Out("x", 2));
        }

        [Fact]
        public void WithoutTheModelTheComponentsSayThereIsNoConnection()
        {
            Environment.SetEnvironmentVariable("STANDIN_MODEL", "absent");
            try
            {
                var run = new HostRun().Do("place b AllaTo.Components.CreateSteelBeamComponent");
                Assert.StartsWith("Not connected to Tekla Structures", run.Messages("b", GH_RuntimeMessageLevel.Error).Single());
            }
            finally { Environment.SetEnvironmentVariable("STANDIN_MODEL", null); }
        }
    }
}
