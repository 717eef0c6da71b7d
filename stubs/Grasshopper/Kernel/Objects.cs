// Stand-in for the host SDK's document objects: descriptions, runtime messages, menus, expiry
// and archiving that every component and parameter shares.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using GH_IO.Serialization;

namespace Grasshopper.Kernel
{
    [Flags]
    public enum GH_Exposure
    {
        hidden = -1, primary = 2, secondary = 4, tertiary = 8, quarternary = 16, quinary = 32,
        senary = 64, septenary = 128, octonary = 256, obscure = 0x10000
    }

    public enum GH_RuntimeMessageLevel { Blank = 0, Remark = 1, Warning = 10, Error = 20 }
    public enum GH_ParamAccess { item, list, tree }
    public enum GH_ParameterSide { Input, Output }
    public enum GH_ParamKind { unknown, floating, input, output }

    public partial interface IGH_InstanceDescription
    {
        string Name { get; set; }
        string NickName { get; set; }
        string Description { get; set; }
        string Category { get; set; }
        string SubCategory { get; set; }
    }

    public partial class GH_InstanceDescription : IGH_InstanceDescription
    {
        public GH_InstanceDescription() { }
        public GH_InstanceDescription(string name, string nickname, string description, string category, string subCategory)
        {
            Name = name; NickName = nickname; Description = description; Category = category; SubCategory = subCategory;
        }
        public GH_InstanceDescription(IGH_InstanceDescription other)
            : this(other.Name, other.NickName, other.Description, other.Category, other.SubCategory) { }
        public string Name { get; set; }
        string _nickName;
        public string NickName { get => _nickName; set { if (_nickName == value) return; _nickName = value; OnNickNameChanged(); } }
        public string Description { get; set; }
        public string Category { get; set; }
        public string SubCategory { get; set; }
        protected virtual void OnNickNameChanged() { }
    }

    public partial interface IGH_DocumentObject : IGH_InstanceDescription
    {
        Guid InstanceGuid { get; }
        Guid ComponentGuid { get; }
        GH_Exposure Exposure { get; }
        bool Obsolete { get; }
        Bitmap Icon_24x24 { get; }
        IGH_Attributes Attributes { get; set; }
        void CreateAttributes();
        GH_Document OnPingDocument();
        void ExpireSolution(bool recompute);
        bool AppendMenuItems(ToolStripDropDown menu);
        bool Write(GH_IWriter writer);
        bool Read(GH_IReader reader);
    }

    public abstract partial class GH_DocumentObject : GH_InstanceDescription, IGH_DocumentObject
    {
        protected IGH_Attributes m_attributes;
        internal GH_Document m_document;

        protected GH_DocumentObject(IGH_InstanceDescription tag) : base(tag) { }
        protected GH_DocumentObject(string name, string nickname, string description, string category, string subcategory)
            : base(name, nickname, description, category, subcategory) { }

        public Guid InstanceGuid { get; internal set; } = Guid.NewGuid();
        public abstract Guid ComponentGuid { get; }
        public virtual GH_Exposure Exposure => GH_Exposure.primary;
        public virtual bool Obsolete => GetType().IsDefined(typeof(ObsoleteAttribute), true);
        protected virtual Bitmap Icon => null;
        public Bitmap Icon_24x24 => Icon;
        public IGH_Attributes Attributes { get => m_attributes; set => m_attributes = value; }
        public abstract void CreateAttributes();

        public virtual GH_Document OnPingDocument() => m_document;
        public virtual void ExpireSolution(bool recompute)
        {
            m_document?.Expire(this);
            if (recompute) m_document?.NewSolution(false);
        }

        /// <summary>Undo records are kept by the document; the stand-in keeps only their names.</summary>
        public Guid RecordUndoEvent(string name) { m_document?.UndoNames.Add(name); return Guid.NewGuid(); }

        /// <summary>
        /// This stub appends only the additional items. Grasshopper's own object menu also puts
        /// standard items, such as the name box, Preview, Enabled and Help, ahead of them.
        /// </summary>
        public virtual bool AppendMenuItems(ToolStripDropDown menu) { AppendAdditionalMenuItems(menu); return true; }
        public virtual void AppendAdditionalMenuItems(ToolStripDropDown menu) { }

        public virtual bool Write(GH_IWriter writer)
        {
            writer.SetGuid("InstanceGuid", InstanceGuid);
            writer.SetString("Name", Name ?? string.Empty);
            writer.SetString("NickName", NickName ?? string.Empty);
            return true;
        }

        /// <summary>An object read from an archive keeps the identity it was written with, as an opened document does.</summary>
        public virtual bool Read(GH_IReader reader)
        {
            if (reader.ItemExists("InstanceGuid")) InstanceGuid = reader.GetGuid("InstanceGuid");
            if (reader.ItemExists("NickName")) NickName = reader.GetString("NickName");
            return true;
        }

        #region menu helpers
        public static ToolStripMenuItem Menu_AppendItem(ToolStrip menu, string text) => Menu_AppendItem(menu, text, null, null, true, false);
        public static ToolStripMenuItem Menu_AppendItem(ToolStrip menu, string text, EventHandler click) => Menu_AppendItem(menu, text, click, null, true, false);
        public static ToolStripMenuItem Menu_AppendItem(ToolStrip menu, string text, EventHandler click, bool enabled) => Menu_AppendItem(menu, text, click, null, enabled, false);
        public static ToolStripMenuItem Menu_AppendItem(ToolStrip menu, string text, EventHandler click, bool enabled, bool @checked) => Menu_AppendItem(menu, text, click, null, enabled, @checked);
        public static ToolStripMenuItem Menu_AppendItem(ToolStrip menu, string text, EventHandler click, Image icon) => Menu_AppendItem(menu, text, click, icon, true, false);
        public static ToolStripMenuItem Menu_AppendItem(ToolStrip menu, string text, EventHandler click, Image icon, object tag)
        {
            var item = Menu_AppendItem(menu, text, click, icon, true, false);
            item.Tag = tag;
            return item;
        }
        public static ToolStripMenuItem Menu_AppendItem(ToolStrip menu, string text, EventHandler click, Image icon, bool enabled, bool @checked)
        {
            var item = new ToolStripMenuItem(text, icon, click) { Enabled = enabled, Checked = @checked };
            menu.Items.Add(item);
            return item;
        }
        public static ToolStripSeparator Menu_AppendSeparator(ToolStrip menu)
        {
            var s = new ToolStripSeparator();
            menu.Items.Add(s);
            return s;
        }
        #endregion
    }

    public partial interface IGH_ActiveObject : IGH_DocumentObject
    {
        bool MutableNickName { get; set; }
        bool Locked { get; set; }
        GH_RuntimeMessageLevel RuntimeMessageLevel { get; }
        IList<string> RuntimeMessages(GH_RuntimeMessageLevel level);
        void AddRuntimeMessage(GH_RuntimeMessageLevel level, string text);
        void ClearRuntimeMessages();
        void ClearData();
        void CollectData();
        void ComputeData();
    }

    public abstract partial class GH_ActiveObject : GH_DocumentObject, IGH_ActiveObject
    {
        readonly List<KeyValuePair<GH_RuntimeMessageLevel, string>> _messages = new List<KeyValuePair<GH_RuntimeMessageLevel, string>>();

        protected GH_ActiveObject(IGH_InstanceDescription tag) : base(tag) { }
        protected GH_ActiveObject(string name, string nickname, string description, string category, string subcategory)
            : base(name, nickname, description, category, subcategory) { }

        public bool MutableNickName { get; set; } = true;
        bool _locked;
        /// <summary>Locking or unlocking expires the object, so the next solution clears or computes it.</summary>
        public bool Locked { get => _locked; set { if (_locked == value) return; _locked = value; m_document?.Expire(this); } }
        internal bool Expired { get; set; } = true;

        public GH_RuntimeMessageLevel RuntimeMessageLevel =>
            _messages.Count == 0 ? GH_RuntimeMessageLevel.Blank : _messages.Max(m => m.Key);
        public IList<string> RuntimeMessages(GH_RuntimeMessageLevel level) =>
            _messages.Where(m => m.Key == level).Select(m => m.Value).ToList();
        public virtual void AddRuntimeMessage(GH_RuntimeMessageLevel level, string text)
        {
            if (!_messages.Any(m => m.Key == level && m.Value == text))
                _messages.Add(new KeyValuePair<GH_RuntimeMessageLevel, string>(level, text));
        }
        public virtual void ClearRuntimeMessages() => _messages.Clear();
        public virtual void ClearData() => ClearRuntimeMessages();
        public abstract void CollectData();
        public abstract void ComputeData();
    }
}
