// Stand-in for the host SDK's object members beyond the core: document hooks, help and icon
// overrides, the menu helpers of objects and parameters, init codes, parameter-server events
// and syncing, and the task-capable component run serially.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using Grasshopper.GUI;

namespace Grasshopper.Kernel
{
    public abstract partial class GH_DocumentObject
    {
        Bitmap _iconOverride;
        public virtual void AddedToDocument(GH_Document document) { }
        public virtual void RemovedFromDocument(GH_Document document) { }
        protected virtual string HelpDescription => Description;
        protected virtual string HtmlHelp_Source() => "GOTO:" + HelpDescription;
        public virtual IEnumerable<string> Keywords => Enumerable.Empty<string>();
        protected virtual Bitmap Internal_Icon_24x24 => Icon;
        public Bitmap IconOverride => _iconOverride;
        public void SetIconOverride(Bitmap icon) => _iconOverride = icon;
        /// <summary>
        /// Empty in this stub; in the SDK it clears the object's cached icon images so that the
        /// next draw rebuilds them.
        /// </summary>
        public void DestroyIconCache() { }
        /// <summary>
        /// Both overloads do nothing in this stub, whereas the SDK has the owning document make an
        /// auto-save, so no recovery file comes from these calls here.
        /// </summary>
        public void TriggerAutoSave() { }
        public void TriggerAutoSave(Guid id) { }

        public static GH_MenuTextBox Menu_AppendTextItem(ToolStrip menu, string text, GH_MenuTextBox.KeyDownEventHandler keydown,
            GH_MenuTextBox.TextChangedEventHandler textchanged, bool lockOnFocus)
        {
            var box = new GH_MenuTextBox(menu, text, lockOnFocus);
            if (keydown != null) box.KeyDown += keydown;
            if (textchanged != null) box.TextChanged += textchanged;
            return box;
        }
        public static ToolStripControlHost Menu_AppendCustomItem(ToolStrip menu, Control control)
        {
            var host = new ToolStripControlHost(control);
            menu.Items.Add(host);
            return host;
        }
        /// <summary>A text box with the object's nickname; Enter renames the object.</summary>
        public void Menu_AppendObjectNameEx(ToolStripDropDown menu) =>
            Menu_AppendTextItem(menu, NickName, (s, e) => { if (e.KeyCode == Keys.Enter) NickName = s.Text; }, null, true);
        /// <summary>
        /// Shows the help description in a message box here; the SDK opens its help window for the
        /// object instead.
        /// </summary>
        public void Menu_AppendObjectHelp(ToolStripDropDown menu) => Menu_AppendItem(menu, "Help...", (s, e) => MessageBox.Show(HelpDescription, Name));
    }

    public abstract partial class GH_ActiveObject
    {
        public GH_SolutionPhase Phase { get; set; } = GH_SolutionPhase.Blank;
        /// <summary>Expires the objects that take data from this one, not this one.</summary>
        protected virtual void ExpireDownStreamObjects()
        {
            var doc = OnPingDocument();
            var outputs = this is IGH_Component c ? c.Params.Output : this is IGH_Param p ? new List<IGH_Param> { p } : new List<IGH_Param>();
            foreach (var r in outputs.SelectMany(o => o.Recipients).ToList())
                doc?.Expire((IGH_DocumentObject)(r as IOwnedParam)?.Owner ?? r);
        }
    }

    public partial interface IGH_BakeAwareObject { bool IsBakeCapable { get; } }

    public partial class GH_RenderArgs { }

    public abstract partial class GH_Component
    {
        public virtual bool IsBakeCapable => Params.Output.Any(p => !p.VolatileData.IsEmpty);
        public virtual void AppendRenderGeometry(GH_RenderArgs args) { }

        /// <summary>Gives the input the text of an init code as its persistent data; false when the text doesn't cast.</summary>
        protected bool AssignInitCodeToInputParameter(int index, string code)
        {
            var p = Params.Input[index];
            var set = p.GetType().GetMethod("SetPersistentData", new[] { typeof(object[]) });
            if (set == null || string.IsNullOrWhiteSpace(code)) return false;
            set.Invoke(p, new object[] { new object[] { code.Trim() } });
            return p.GetType().GetProperty("PersistentDataCount")?.GetValue(p) is int n && n > 0;
        }
    }

    /// <summary>A component that may solve its iterations as tasks. The stand-in runs serially: no pre-solve, no stored results.</summary>
    public abstract partial class GH_TaskCapableComponent<T> : GH_Component
    {
        protected GH_TaskCapableComponent(string name, string nickname, string description, string category, string subCategory)
            : base(name, nickname, description, category, subCategory) { }
        public List<Task<T>> TaskList { get; } = new List<Task<T>>();
        /// <summary>
        /// Fixed at false here, so code that gathers tasks on a first pass and collects them on a
        /// second never sees the first pass; in the SDK it is true during that pre-solve pass when
        /// tasks are used.
        /// </summary>
        public bool InPreSolve => false;
        public bool UseTasks { get; set; }
        /// <summary>
        /// Always the token that never cancels here; in the SDK it is cancelled when the running
        /// solution is aborted.
        /// </summary>
        protected CancellationToken CancelToken => CancellationToken.None;
        /// <summary>
        /// Always false with a default result here, so a SolveInstance that checks this first goes
        /// on to compute directly; in the SDK it hands back the result that a task stored during
        /// pre-solve.
        /// </summary>
        protected bool GetSolveResults(IGH_DataAccess DA, out T result) { result = default(T); return false; }
    }

    public partial class GH_ParamServerEventArgs : EventArgs
    {
        public GH_ParamServerEventArgs(IGH_Param parameter, GH_ParameterSide side, int index, GH_ObjectChangedEventArgs original)
        { Parameter = parameter; ParameterSide = side; ParameterIndex = index; OriginalArguments = original; }
        public IGH_Param Parameter { get; }
        public GH_ParameterSide ParameterSide { get; }
        public int ParameterIndex { get; }
        public GH_ObjectChangedEventArgs OriginalArguments { get; }
    }

    public partial class GH_ObjectChangedEventArgs : EventArgs
    {
        public GH_ObjectChangedEventArgs(IGH_DocumentObject sender, GH_ObjectEventType type) { Sender = sender; Type = type; }
        public IGH_DocumentObject Sender { get; }
        public GH_ObjectEventType Type { get; }
    }

    public partial class GH_ComponentParamServer : IEnumerable<IGH_Param>
    {
        public delegate void ParameterChangedEventHandler(object sender, GH_ParamServerEventArgs e);
        public delegate void ParameterSourcesChangedEventHandler(object sender, GH_ParamServerEventArgs e);
        public delegate void ParameterNickNameChangedEventHandler(object sender, GH_ParamServerEventArgs e);
        public event ParameterChangedEventHandler ParameterChanged;
        public event ParameterSourcesChangedEventHandler ParameterSourcesChanged;
        public event ParameterNickNameChangedEventHandler ParameterNickNameChanged;

        public IEnumerator<IGH_Param> GetEnumerator() => Input.Concat(Output).GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();

        /// <summary>Raised by a parameter of this server when its sources or nickname change.</summary>
        internal void OnParamChanged(IGH_Param p, GH_ObjectEventType type)
        {
            var side = Input.Contains(p) ? GH_ParameterSide.Input : GH_ParameterSide.Output;
            var e = new GH_ParamServerEventArgs(p, side, side == GH_ParameterSide.Input ? Input.IndexOf(p) : Output.IndexOf(p),
                new GH_ObjectChangedEventArgs(p, type));
            if (e.ParameterIndex < 0) return;
            ParameterChanged?.Invoke(this, e);
            if (type == GH_ObjectEventType.Sources) ParameterSourcesChanged?.Invoke(this, e);
            if (type == GH_ObjectEventType.NickName) ParameterNickNameChanged?.Invoke(this, e);
        }

        public partial interface IGH_SyncObject { }
        sealed class SyncObject : IGH_SyncObject { public List<IGH_Param> Params; }
        public IGH_SyncObject EmitSyncObject() => new SyncObject { Params = this.ToList() };
        /// <summary>Takes ownership of parameters added to the lists directly and isolates the ones removed.</summary>
        public void Sync(IGH_SyncObject sync)
        {
            foreach (var p in this) Own(p);
            foreach (var p in ((SyncObject)sync).Params.Except(this).ToList())
            {
                p.RemoveAllSources();
                foreach (var r in p.Recipients.ToList()) r.RemoveSource(p);
            }
        }
    }
}

namespace Grasshopper.Kernel
{
    /// <summary>The component's table of named settings, kept in its archive; a change calls ValuesChanged.</summary>
    public abstract partial class GH_Component
    {
        readonly Dictionary<string, object> _values = new Dictionary<string, object>();
        protected virtual void ValuesChanged() { }
        protected bool GetValue(string name, bool @default) => _values.TryGetValue(name, out var v) ? (bool)v : @default;
        protected int GetValue(string name, int @default) => _values.TryGetValue(name, out var v) ? (int)v : @default;
        protected double GetValue(string name, double @default) => _values.TryGetValue(name, out var v) ? (double)v : @default;
        protected string GetValue(string name, string @default) => _values.TryGetValue(name, out var v) ? (string)v : @default;
        protected void SetValue(string name, bool value) => Set(name, value);
        protected void SetValue(string name, int value) => Set(name, value);
        protected void SetValue(string name, double value) => Set(name, value);
        protected void SetValue(string name, string value) => Set(name, value);
        void Set(string name, object value) { _values[name] = value; ValuesChanged(); }

        void WriteValues(GH_IO.Serialization.GH_IWriter writer)
        {
            if (_values.Count == 0) return;
            var chunk = writer.CreateChunk("ValueTable");
            foreach (var kv in _values)
                switch (kv.Value)
                {
                    case bool b: chunk.SetBoolean(kv.Key, b); break;
                    case int i: chunk.SetInt32(kv.Key, i); break;
                    case double d: chunk.SetDouble(kv.Key, d); break;
                    case string s: chunk.SetString(kv.Key, s); break;
                }
        }

        void ReadValues(GH_IO.Serialization.GH_IReader reader)
        {
            if (!(reader.FindChunk("ValueTable") is GH_IO.Serialization.GH_Chunk chunk)) return;
            foreach (var kv in chunk.Items) _values[kv.Key] = kv.Value;
            ValuesChanged();
        }
    }
}
