/*
 * Wraps a host session whose printed output goes into a string log. It gives tests chained script
 * execution, component lookup by id, and string views of output trees and runtime messages.
 */
using System.IO;
using System.Linq;
using Grasshopper.Kernel;
using Host;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace CSharp.Tests
{
    /// <summary>A host session whose printed output the tests can read, with helpers to read output trees.</summary>
    public class HostRun
    {
        public readonly StringWriter Log = new StringWriter();
        public readonly HostSession Host;

        public HostRun() { Host = new HostSession(Log); }

        /// <summary>
        /// Runs each line in turn and returns this run, so calls can be chained.
        /// </summary>
        public HostRun Do(params string[] lines)
        {
            foreach (var line in lines) Host.Execute(line);
            return this;
        }

        public IGH_Component this[string id] => (IGH_Component)Host.Objects[id];

        /// <summary>
        /// Each item becomes its ToString text. A null item stays null, and the tests compare
        /// against that directly.
        /// </summary>
        public string[] Out(string id, int output) =>
            this[id].Params.Output[output].VolatileData.AllData(false).Select(g => g?.ToString()).ToArray();

        public string[] Messages(string id, GH_RuntimeMessageLevel level) => this[id].RuntimeMessages(level).ToArray();

        /// <summary>
        /// A new GUID in each name keeps every path distinct inside the temp folder; nothing is
        /// created on disk here.
        /// </summary>
        public static string TempFile(string name) => Path.Combine(Path.GetTempPath(), "sc-tests-" + System.Guid.NewGuid().ToString("N") + "-" + name);
    }
}
