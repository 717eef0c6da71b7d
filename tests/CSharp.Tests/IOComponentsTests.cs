/*
 * Exercises the data output and data input components through a shared file. The output writes its
 * named inputs to a path picked through a menu item, and the input reads that file back into one
 * output per written slot. Other tests cover missing, unwritable and corrupt files, settings kept
 * through a copy, and a PDB importer that turns atom and bond records into atoms and lines.
 */
using System;
using System.IO;
using Grasshopper.Kernel;
using IOComponents;
using Xunit;

namespace CSharp.Tests
{
    public class IOComponentsTests
    {
        /// <summary>
        /// Places the writer and adds a second input. It gives the first input three values and the
        /// second a point, then supplies the path and picks the menu item that writes the file.
        /// </summary>
        static HostRun WriteData(string file) => new HostRun().Do(
            "place out IOComponents.DataOutputComponent",
            "insert out input",
            "set out.0 1 | 2.5 | three",
            "set out.1 {1, 2, 3}",
            "answer " + file,
            "menu out 目的地(D)");

        [Fact]
        public void DataInputReadsBackWhatDataOutputWrote()
        {
            var file = HostRun.TempFile("a.ghdata");
            // The reader gets the same path through its own menu item.
            var run = WriteData(file).Do("place in IOComponents.DataInputComponent", "answer " + file, "menu in 来源(S)");
            Assert.True(File.Exists(file));
            Assert.Equal(2, run["in"].Params.Output.Count);
            // The outputs take the writer's input names, A and B.
            Assert.Equal(new[] { "A", "B" }, new[] { run["in"].Params.Output[0].NickName, run["in"].Params.Output[1].NickName });
            Assert.Equal(new[] { "1", "2.5", "three" }, run.Out("in", 0));
            Assert.Equal(new[] { "{1, 2, 3}" }, run.Out("in", 1));
            // The reader's message shows the file name without its extension.
            Assert.Equal(Path.GetFileNameWithoutExtension(file), run["in"].Message);
        }

        [Fact]
        public void DataInputReadsBackALine()
        {
            var file = HostRun.TempFile("l.ghdata");
            var run = new HostRun().Do("place ln Param_Line", "set ln 0,0,0,3,4,0", "place out IOComponents.DataOutputComponent", "insert out input", "wire ln out.0",
                "answer " + file, "menu out 目的地(D)", "place in IOComponents.DataInputComponent", "answer " + file, "menu in 来源(S)");
            // The line from 0,0,0 to 3,4,0 comes back with its length, 5.
            Assert.Equal(new[] { "Line (L:5)" }, run.Out("in", 0));
        }

        [Fact]
        public void DataOutputWarnsWithoutDestinationAndSkipsUnnamedInputs()
        {
            var run = new HostRun().Do("place out IOComponents.DataOutputComponent", "set out.0 1");
            // With no destination set yet, the writer only warns.
            Assert.Contains("无目的地文本被指定。", run.Messages("out", GH_RuntimeMessageLevel.Warning));

            var file = HostRun.TempFile("b.ghdata");
            run.Do("answer " + file, "menu out 目的地(D)", "place in IOComponents.DataInputComponent", "answer " + file, "menu in 来源(S)");
            // Its only input has no name, so it is left out with a warning.
            Assert.Contains("无名称的参数不能被包含在内。", run.Messages("out", GH_RuntimeMessageLevel.Warning));
            // The unnamed slot is still counted, so the reader keeps its place with a "?" output.
            Assert.Equal("?", run["in"].Params.Output[0].NickName);
            // That output holds no items.
            Assert.Empty(run.Out("in", 0));
        }

        [Fact]
        public void DataOutputReportsAnUnwritableDestination()
        {
            var run = new HostRun().Do("place out IOComponents.DataOutputComponent", "insert out input", "set out.0 1",
                "answer " + Path.Combine(HostRun.TempFile("missing-dir"), "c.ghdata"), "menu out 目的地(D)");
            // Exactly one error is raised for it.
            Assert.Single(run.Messages("out", GH_RuntimeMessageLevel.Error));
        }

        [Fact]
        public void DataInputWarnsOfMissingFileAndRejectsCorruptFile()
        {
            var missing = HostRun.TempFile("none.ghdata");
            var run = new HostRun().Do("place in IOComponents.DataInputComponent");
            // A fresh reader with no source only warns.
            Assert.Contains("无源文件被指定。", run.Messages("in", GH_RuntimeMessageLevel.Warning));
            run.Do("answer " + missing, "menu in 来源(S)");
            // A path with no file behind it warns and names the path.
            Assert.Contains("源文件位置不存在:" + missing, run.Messages("in", GH_RuntimeMessageLevel.Warning));

            var corrupt = HostRun.TempFile("bad.ghdata");
            File.WriteAllText(corrupt, "not a data file");
            run.Do("answer " + corrupt, "menu in 来源(S)");
            // Plain text that isn't a data file is an error, not a warning.
            Assert.Contains("来源数据文件是损坏的。", run.Messages("in", GH_RuntimeMessageLevel.Error));
        }

        [Fact]
        public void CopiesKeepFileAndDelaySettings()
        {
            var file = HostRun.TempFile("d.ghdata");
            var run = WriteData(file).Do("place in IOComponents.DataInputComponent", "answer " + file, "menu in 来源(S)",
                "menu in 延迟(D) > 长(L)", "copy in2 in");
            var copy = (DataInputComponent)run["in2"];
            Assert.Equal(file, copy.SourceFile);
            // The long delay is 2000 ms.
            Assert.Equal(TimeSpan.FromMilliseconds(2000), copy.DelayOnSourceChange);
            Assert.Equal(new[] { "1", "2.5", "three" }, run.Out("in2", 0));
            // the copied output, with nothing wired to it, rewrites the file empty, and both inputs follow the file
            run.Do("copy out2 out", "menu in 延迟(D) > 长(L)");
            // in2 now reads the emptied file.
            Assert.Empty(run.Out("in2", 0));
            Assert.Equal(file, ((DataOutputComponent)run["out2"]).Destination);
            // The copied writer keeps both inputs, including the inserted one.
            Assert.Equal(2, run["out2"].Params.Input.Count);
        }

        [Fact]
        public void PdbImporterGivesAtomsAndOneLinePerBond()
        {
            var pdb = HostRun.TempFile("water.pdb");
            // The file has three atoms: two ATOM records and one HETATM record. The bond records
            // give 1 to 2 and 3, then 2 to 1 again, then 1 to 9.
            File.WriteAllLines(pdb, new[]
            {
                "ATOM      1  O   HOH A   1       0.000   0.000   0.000  1.00  0.00           O",
                "ATOM      2  H1  HOH A   1       0.757   0.586   0.000  1.00  0.00           H",
                "HETATM    3  H2  HOH A   1      -0.757   0.586   0.000  1.00  0.00           H",
                "CONECT    1    2    3",
                "CONECT    2    1",
                "CONECT    1    9",
            });
            var run = new HostRun().Do("place pdb IOComponents.PDBFileImporter", "set pdb.0 " + pdb, "draw pdb");
            // Each atom shows its serial, its name, the atomic number of its element (O 8, H 1)
            // and its position.
            Assert.Equal(new[] { "Atom 1 O (8) {0, 0, 0}", "Atom 2 H1 (1) {0.757, 0.586, 0}", "Atom 3 H2 (1) {-0.757, 0.586, 0}" }, run.Out("pdb", 0));
            // 1-2 is listed twice and 1-9 names no atom: two lines remain.
            Assert.Equal(2, run.Out("pdb", 1).Length);
            // The preview draws the three atoms as one point cloud.
            Assert.Contains("draw: point cloud of 3 points, size 4", run.Log.ToString());
        }

        [Fact]
        public void PdbImporterReportsAFileItCannotParse()
        {
            var bad = HostRun.TempFile("bad.pdb");
            // The serial and the x coordinate are not numbers.
            File.WriteAllText(bad, "ATOM   xx  O   HOH A   1       a.000   0.000   0.000\n");
            var run = new HostRun().Do("place pdb IOComponents.PDBFileImporter", "set pdb.0 " + bad);
            Assert.Contains("文件无法解析", run.Messages("pdb", GH_RuntimeMessageLevel.Error));
            run.Do("set pdb.0 " + HostRun.TempFile("absent.pdb"));
            // A file that doesn't exist gets the same parse error.
            Assert.Contains("文件无法解析", run.Messages("pdb", GH_RuntimeMessageLevel.Error));
        }
    }
}
