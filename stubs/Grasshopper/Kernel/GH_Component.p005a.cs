// Stand-in for the host SDK: component members for init codes, help text, icon cache, upgrades
// and the older variable-parameter interface.
using System;
using System.Collections.Generic;
using System.Linq;
using Grasshopper.Kernel.Types;

namespace Grasshopper.Kernel
{
    /// <summary>Objects that take a short code typed when they are placed.</summary>
    public partial interface IGH_InitCodeAware
    {
        void SetInitCode(string code);
    }

    public abstract partial class GH_Component
    {
        protected virtual string HelpDescription => Description;

        /// <summary>Sets an input's persistent data from a typed code; false when the code doesn't cast.</summary>
        protected bool AssignInitCodeToInputParameter(int index, string code)
        {
            if (index < 0 || index >= Params.Input.Count || code == null) return false;
            var p = Params.Input[index];
            var set = p.GetType().GetMethod("SetPersistentData", new[] { typeof(object[]) });
            if (set == null) return false;
            var text = code.Length > 1 && code.StartsWith("\"") && code.EndsWith("\"") ? code.Substring(1, code.Length - 2) : code;
            if (!(p.GetType().GetMethod("TryConvert")?.Invoke(p, new object[] { text, null }) is bool ok) || !ok) return false;
            set.Invoke(p, new object[] { new object[] { text } });
            ExpireSolution(false);
            return true;
        }

        /// <summary>Icons are not cached by the stand-in; nothing to drop.</summary>
        public void DestroyIconCache() { }
    }

    /// <summary>Replaces an obsolete object in a document by its newer version.</summary>
    public partial interface IGH_UpgradeObject
    {
        Guid UpgradeFrom { get; }
        Guid UpgradeTo { get; }
        DateTime Version { get; }
        IGH_DocumentObject Upgrade(IGH_DocumentObject target, GH_Document document);
    }

    public static partial class GH_UpgradeUtil
    {
        /// <summary>Swaps a component for a new one of the registered class with the given id.</summary>
        public static IGH_Component SwapComponents(IGH_Component oldComponent, Guid newId)
        {
            var t = Instances.ComponentServer.ObjectTypes.FirstOrDefault(x => typeof(IGH_Component).IsAssignableFrom(x)
                && ((IGH_DocumentObject)Activator.CreateInstance(x)).ComponentGuid == newId);
            return t == null ? null : SwapComponents(oldComponent, (IGH_Component)Activator.CreateInstance(t));
        }

        /// <summary>The new component takes over the old one's parameters (with their wires and settings) and its place in the document.</summary>
        public static IGH_Component SwapComponents(IGH_Component oldComponent, IGH_Component newComponent)
        {
            if (oldComponent == null || newComponent == null) return null;
            newComponent.NickName = oldComponent.NickName;
            foreach (var side in new[] { newComponent.Params.Input, newComponent.Params.Output }) side.Clear();
            foreach (var p in oldComponent.Params.Input.ToList()) newComponent.Params.RegisterInputParam(p);
            foreach (var p in oldComponent.Params.Output.ToList()) newComponent.Params.RegisterOutputParam(p);
            oldComponent.Params.Input.Clear();
            oldComponent.Params.Output.Clear();
            var doc = oldComponent.OnPingDocument();
            if (doc != null)
            {
                var i = doc.Objects.IndexOf(oldComponent);
                doc.RemoveObject(oldComponent, false);
                doc.AddObject(newComponent, false);
                doc.Objects.Remove(newComponent);
                doc.Objects.Insert(Math.Max(0, i), newComponent);
                newComponent.ExpireSolution(false);
            }
            return newComponent;
        }
    }

    public enum GH_VarParamSide { Input, Output }

    public partial class GH_VarParamEventArgs : EventArgs
    {
        public GH_VarParamEventArgs(GH_VarParamSide side, int index) { Side = side; Index = index; }
        public GH_VarParamSide Side { get; }
        public int Index { get; }
    }

    /// <summary>The older generation of components whose inputs or outputs the user can add and remove.</summary>
    public partial interface IGH_VarParamComponent : IGH_Component
    {
        bool IsInputVariable { get; }
        bool IsOutputVariable { get; }
        bool IsVariableParam(GH_VarParamEventArgs e);
        IGH_Param ConstructVariable(GH_VarParamEventArgs e);
        void ManagerConstructed(GH_VarParamSide side, GUI.GH_VariableParameterManager manager);
        void ParametersModified(GH_VarParamSide side);
    }

    public enum GH_ObjectEventType { Unset, NickName, NickNameAccepted, Sources, DataMapping, Icon, Layout, Options }

    public partial class GH_ObjectChangedEventArgs : EventArgs
    {
        public GH_ObjectChangedEventArgs(IGH_DocumentObject sender, GH_ObjectEventType type) { Sender = sender; Type = type; }
        public IGH_DocumentObject Sender { get; }
        public GH_ObjectEventType Type { get; }
    }

    public partial class GH_ParamServerEventArgs : EventArgs
    {
        public GH_ParamServerEventArgs(IGH_Param parameter, GH_ParameterSide side, int index, GH_ObjectChangedEventArgs original)
        {
            Parameter = parameter; ParameterSide = side; ParameterIndex = index; OriginalArguments = original;
        }
        public IGH_Param Parameter { get; }
        public GH_ParameterSide ParameterSide { get; }
        public int ParameterIndex { get; }
        public GH_ObjectChangedEventArgs OriginalArguments { get; }
    }

    public partial class GH_ComponentParamServer
    {
        public delegate void ParameterChangedEventHandler(object sender, GH_ParamServerEventArgs e);
        public delegate void ParameterSourcesChangedEventHandler(object sender, GH_ParamServerEventArgs e);
        public event ParameterChangedEventHandler ParameterChanged;
        public event ParameterSourcesChangedEventHandler ParameterSourcesChanged;

        GH_ParamServerEventArgs Args(IGH_Param p, GH_ObjectEventType type)
        {
            var input = Input.IndexOf(p);
            return new GH_ParamServerEventArgs(p, input >= 0 ? GH_ParameterSide.Input : GH_ParameterSide.Output,
                input >= 0 ? input : Output.IndexOf(p), new GH_ObjectChangedEventArgs(p, type));
        }

        /// <summary>Called by a parameter of this component when its sources or nickname change.</summary>
        internal void OnSourcesChanged(IGH_Param p) => ParameterSourcesChanged?.Invoke(this, Args(p, GH_ObjectEventType.Sources));
        internal void OnParameterChanged(IGH_Param p, GH_ObjectEventType type) => ParameterChanged?.Invoke(this, Args(p, type));

        /// <summary>The first nickname made of the given characters that is not in the list of used ones.</summary>
        public static string InventUniqueNickname(string characters, IList<string> existing) =>
            InventUniqueNickname(characters, existing.Select(n => (IGH_Param)new Parameters.Param_GenericObject { NickName = n }));

        /// <summary>A record of the outputs and their recipients, to reconnect after the outputs change.</summary>
        public partial interface IGH_SyncObject { }
        sealed class SyncObject : IGH_SyncObject
        {
            internal readonly List<KeyValuePair<IGH_Param, List<IGH_Param>>> Outputs = new List<KeyValuePair<IGH_Param, List<IGH_Param>>>();
        }

        public IGH_SyncObject EmitSyncObject()
        {
            var s = new SyncObject();
            foreach (var p in Output) s.Outputs.Add(new KeyValuePair<IGH_Param, List<IGH_Param>>(p, p.Recipients.ToList()));
            return s;
        }

        /// <summary>Takes in parameters added straight to the lists and unwires outputs that were removed.</summary>
        public void Sync(IGH_SyncObject sync)
        {
            foreach (var p in Input.Concat(Output)) Own(p);
            if (sync is SyncObject s)
                foreach (var kv in s.Outputs.Where(kv => !Output.Contains(kv.Key)))
                    foreach (var r in kv.Value) r.RemoveSource(kv.Key);
        }
    }
}

namespace Grasshopper.GUI
{
    using Grasshopper.Kernel;

    /// <summary>The canvas tool that adds and removes the parameters of an IGH_VarParamComponent.</summary>
    public partial class GH_VariableParameterManager
    {
        public GH_VariableParameterManager(IGH_VarParamComponent owner, GH_VarParamSide side) { Owner = owner; Side = side; owner.ManagerConstructed(side, this); }
        public IGH_VarParamComponent Owner { get; }
        public GH_VarParamSide Side { get; }
        public GH_StringPattern NameConstructor { get; set; }

        /// <summary>Adds a parameter at the end of the side, as the canvas does when the user asks for one.</summary>
        public bool AddParameter()
        {
            var list = Side == GH_VarParamSide.Input ? Owner.Params.Input : Owner.Params.Output;
            var e = new GH_VarParamEventArgs(Side, list.Count);
            if (!(Side == GH_VarParamSide.Input ? Owner.IsInputVariable : Owner.IsOutputVariable) || !Owner.IsVariableParam(e)) return false;
            var p = Owner.ConstructVariable(e);
            if (p == null) return false;
            if (NameConstructor != null && string.IsNullOrEmpty(p.NickName))
            {
                NameConstructor.Reset();
                var used = new HashSet<string>(list.Select(x => x.NickName));
                string n;
                do n = NameConstructor.Next(); while (used.Contains(n));
                p.NickName = n;
            }
            if (Side == GH_VarParamSide.Input) Owner.Params.RegisterInputParam(p); else Owner.Params.RegisterOutputParam(p);
            Owner.ParametersModified(Side);
            Owner.ExpireSolution(false);
            return true;
        }
    }
}
