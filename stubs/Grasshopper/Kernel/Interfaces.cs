// Stand-in for the host SDK's object interfaces and enums beyond the core: init codes, upgraders,
// state, data mapping, getter results and solution phases, and the upgrade utility.
using System;
using System.Linq;

namespace Grasshopper.Kernel
{
    public enum GH_DataMapping { None, Flatten, Graft }
    public enum GH_GetterResult { success, cancel, accept }
    public enum GH_SolutionPhase { Blank, Collecting, Collected, Computing, Computed, Failed }
    public enum GH_ParamWireDisplay { @default, faint, hidden }
    public enum GH_ObjectEventType { NickName, NickNameAccepted, Icon, IconDisplayMode, Sources, Layout, Options, Preview, PreviewExposure, Enabled, PersistentData, DataMatching, Custom }

    /// <summary>An object that takes the text typed after its name when it is placed.</summary>
    public partial interface IGH_InitCodeAware { void SetInitCode(string code); }

    /// <summary>Replaces an old object class by a new one when a file is opened.</summary>
    public partial interface IGH_UpgradeObject
    {
        DateTime Version { get; }
        Guid UpgradeFrom { get; }
        Guid UpgradeTo { get; }
        IGH_DocumentObject Upgrade(IGH_DocumentObject target, GH_Document document);
    }

    public partial interface IGH_StateAwareObject
    {
        void LoadState(string state);
        string SaveState();
    }

    public static partial class GH_UpgradeUtil
    {
        /// <summary>Places a new component of the given class where the old one was; it takes over the old
        /// component's parameters (with their wires and settings), so it keeps only the parameters the old one had.</summary>
        public static IGH_Component SwapComponents(IGH_Component oldComponent, Guid newId)
        {
            var fresh = Instances.ComponentServer.EmitObject(newId) as IGH_Component;
            if (fresh == null) return null;
            fresh.Params.Input.Clear();
            fresh.Params.Output.Clear();
            foreach (var p in oldComponent.Params.Input) fresh.Params.RegisterInputParam(p);
            foreach (var p in oldComponent.Params.Output) fresh.Params.RegisterOutputParam(p);
            oldComponent.Params.Input.Clear();
            oldComponent.Params.Output.Clear();
            return SwapComponents(oldComponent, fresh, false) ? fresh : null;
        }
        /// <summary>Puts the new component in the old one's place and moves the wires over, input by input and output by output.</summary>
        public static bool SwapComponents(IGH_Component oldComponent, IGH_Component newComponent)
        {
            MigrateInputParameters(oldComponent, newComponent, Enumerable.Range(0, Math.Min(oldComponent.Params.Input.Count, newComponent.Params.Input.Count)).ToArray());
            MigrateOutputParameters(oldComponent, newComponent);
            return SwapComponents(oldComponent, newComponent, false);
        }
        /// <summary>Puts the new component in the old one's place in its document (keeping its id when asked).</summary>
        public static bool SwapComponents(IGH_Component oldComponent, IGH_Component newComponent, bool keepInstanceGuid)
        {
            if (newComponent.Attributes == null) newComponent.CreateAttributes();
            if (oldComponent.Attributes != null) newComponent.Attributes.Pivot = oldComponent.Attributes.Pivot;
            newComponent.NickName = oldComponent.NickName;
            if (keepInstanceGuid && newComponent is GH_DocumentObject n) n.InstanceGuid = oldComponent.InstanceGuid;
            var doc = oldComponent.OnPingDocument();
            if (doc == null) return true;
            var i = doc.Objects.IndexOf(oldComponent);
            doc.RemoveObject(oldComponent, false);
            doc.AddObject(newComponent, false);
            if (i >= 0) { doc.Objects.Remove(newComponent); doc.Objects.Insert(i, newComponent); }
            return true;
        }
        public static void MigrateInputParameters(IGH_Component from, IGH_Component to, int[] indices) => MigrateInputParameters(from, to, indices, indices);
        /// <summary>Moves the sources (and persistent data) of inputs fromIndices[i] to inputs toIndices[i].</summary>
        public static void MigrateInputParameters(IGH_Component from, IGH_Component to, int[] fromIndices, int[] toIndices)
        {
            for (int i = 0; i < fromIndices.Length; i++)
            {
                var a = from.Params.Input[fromIndices[i]];
                var b = to.Params.Input[toIndices[i]];
                foreach (var s in a.Sources.ToList()) { a.RemoveSource(s); b.AddSource(s); }
                var chunk = new GH_IO.Serialization.GH_LooseChunk("param");
                a.Write(chunk);
                var nick = b.NickName;
                b.Read(chunk);
                b.NickName = nick;
            }
        }
        /// <summary>Moves the recipients of each output to the output of the same index.</summary>
        public static void MigrateOutputParameters(IGH_Component from, IGH_Component to)
        {
            for (int i = 0; i < Math.Min(from.Params.Output.Count, to.Params.Output.Count); i++)
                foreach (var r in from.Params.Output[i].Recipients.ToList()) { r.RemoveSource(from.Params.Output[i]); r.AddSource(to.Params.Output[i]); }
        }
    }

    public partial class GH_ComponentServer
    {
        /// <summary>An instance of the registered class whose ComponentGuid is the given one.</summary>
        public IGH_DocumentObject EmitObject(Guid id)
        {
            foreach (var t in ObjectTypes)
            {
                var o = (IGH_DocumentObject)Activator.CreateInstance(t);
                if (o.ComponentGuid == id) return o;
            }
            return null;
        }
    }
}
