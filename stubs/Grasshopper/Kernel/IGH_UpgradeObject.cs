// Stand-in for the host SDK: upgraders that replace an obsolete component in a loaded document.
using System;
using System.Linq;
using GH_IO.Serialization;

namespace Grasshopper.Kernel
{
    public partial interface IGH_UpgradeObject
    {
        DateTime Version { get; }
        Guid UpgradeFrom { get; }
        Guid UpgradeTo { get; }
        IGH_DocumentObject Upgrade(IGH_DocumentObject target, GH_Document document);
    }

    public static partial class GH_UpgradeUtil
    {
        /// <summary>Moves the wires and stored data of old input from[i] onto new input to[i].</summary>
        public static void MigrateInputParameters(IGH_Component from, IGH_Component to, int[] fromIndices, int[] toIndices)
        {
            for (int i = 0; i < fromIndices.Length; i++) Migrate(from.Params.Input[fromIndices[i]], to.Params.Input[toIndices[i]]);
        }

        /// <summary>Moves the recipients of each old output onto the new output of the same index.</summary>
        public static void MigrateOutputParameters(IGH_Component from, IGH_Component to)
        {
            for (int i = 0; i < Math.Min(from.Params.Output.Count, to.Params.Output.Count); i++)
                foreach (var r in from.Params.Output[i].Recipients.ToArray())
                {
                    r.RemoveSource(from.Params.Output[i]);
                    r.AddSource(to.Params.Output[i]);
                }
        }

        /// <summary>Puts the new component in the old one's place in its document; with migrate, all parameters move by index.</summary>
        public static void SwapComponents(IGH_Component from, IGH_Component to, bool migrate)
        {
            if (migrate)
            {
                for (int i = 0; i < Math.Min(from.Params.Input.Count, to.Params.Input.Count); i++) Migrate(from.Params.Input[i], to.Params.Input[i]);
                MigrateOutputParameters(from, to);
            }
            var doc = from.OnPingDocument();
            if (doc == null) return;
            doc.AddObject(to, false);
            doc.RemoveObject(from, false);
        }

        static void Migrate(IGH_Param from, IGH_Param to)
        {
            foreach (var s in from.Sources.ToArray()) { from.RemoveSource(s); to.AddSource(s); }
            var chunk = new GH_LooseChunk("param");
            from.Write(chunk);
            to.Read(chunk);
        }
    }
}
