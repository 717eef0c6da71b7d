// Stand-in for the host SDK's parameter members beyond the core: data mapping and wire display
// settings, the parameter menus, prompts for persistent data, and the geometry parameter base.
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Grasshopper.Kernel.Types;

namespace Grasshopper.Kernel
{
    public partial interface IGH_Param
    {
        GH_DataMapping DataMapping { get; set; }
        GH_ParamWireDisplay WireDisplay { get; set; }
        bool Reverse { get; set; }
        bool Simplify { get; set; }
    }

    public abstract partial class GH_Param<T>
    {
        public GH_DataMapping DataMapping { get; set; }
        public GH_ParamWireDisplay WireDisplay { get; set; }
        public bool Reverse { get; set; }
        public bool Simplify { get; set; }
        public virtual bool IconCapableUI => true;

        protected override void OnNickNameChanged() => m_owner?.Params.OnParamChanged(this, GH_ObjectEventType.NickName);

        public override bool AppendMenuItems(ToolStripDropDown menu)
        {
            AppendAdditionalMenuItems(menu);
            return true;
        }
        /// <summary>
        /// Reverse and Simplify are missing from this default list, so here they appear only where
        /// a subclass appends them with the helpers below. Grasshopper offers both on every input.
        /// </summary>
        public override void AppendAdditionalMenuItems(ToolStripDropDown menu)
        {
            // Outputs get none of these items in this stub, whereas Grasshopper also lets output
            // parameters be flattened, grafted, simplified and reversed.
            if (Kind == GH_ParamKind.output) return;
            Menu_AppendWireDisplay(menu);
            Menu_AppendDisconnectWires(menu);
            Menu_AppendFlattenParameter(menu);
            Menu_AppendGraftParameter(menu);
        }

        protected void Menu_AppendWireDisplay(ToolStripDropDown menu)
        {
            var item = Menu_AppendItem(menu, "Wire Display");
            foreach (var d in new[] { GH_ParamWireDisplay.@default, GH_ParamWireDisplay.faint, GH_ParamWireDisplay.hidden })
                Menu_AppendItem(item.DropDown, d.ToString(), (s, e) => WireDisplay = d, true, WireDisplay == d);
        }
        protected void Menu_AppendDisconnectWires(ToolStripDropDown menu)
        {
            if (SourceCount == 0) return;
            var item = Menu_AppendItem(menu, "Disconnect");
            foreach (var s in Sources.ToList())
                Menu_AppendItem(item.DropDown, s.NickName, (o, e) => { RemoveSource(s); ExpireSolution(true); });
        }
        protected void Menu_AppendReverseParameter(ToolStripDropDown menu) =>
            Menu_AppendItem(menu, "Reverse", (s, e) => { Reverse = !Reverse; ExpireSolution(true); }, true, Reverse);
        protected void Menu_AppendSimplifyParameter(ToolStripDropDown menu) =>
            Menu_AppendItem(menu, "Simplify", (s, e) => { Simplify = !Simplify; ExpireSolution(true); }, true, Simplify);
        protected void Menu_AppendFlattenParameter(ToolStripDropDown menu) => AppendMapping(menu, "Flatten", GH_DataMapping.Flatten);
        protected void Menu_AppendGraftParameter(ToolStripDropDown menu) => AppendMapping(menu, "Graft", GH_DataMapping.Graft);
        void AppendMapping(ToolStripDropDown menu, string text, GH_DataMapping mapping) =>
            Menu_AppendItem(menu, text, (s, e) =>
            {
                DataMapping = DataMapping == mapping ? GH_DataMapping.None : mapping;
                ExpireSolution(true);
            }, true, DataMapping == mapping);
    }

    public abstract partial class GH_PersistentParam<T>
    {
        /// <summary>Asks the user for values in the viewport; there is none here, so the prompt is cancelled.</summary>
        protected virtual GH_GetterResult Prompt_Singular(ref T value) => GH_GetterResult.cancel;
        protected virtual GH_GetterResult Prompt_Plural(ref List<T> values) => GH_GetterResult.cancel;
        protected virtual ToolStripMenuItem Menu_CustomSingleValueItem() => null;
        protected virtual ToolStripMenuItem Menu_CustomMultiValueItem() => null;

        public override void AppendAdditionalMenuItems(ToolStripDropDown menu)
        {
            base.AppendAdditionalMenuItems(menu);
            if (Kind == GH_ParamKind.output) return;
            Menu_AppendSeparator(menu);
            Menu_AppendDestroyPersistent(menu);
            Menu_AppendInternaliseData(menu);
            if (!AngleParameter) return;
            Menu_AppendItem(menu, "Degrees", (s, e) => { UseDegrees = true; ExpireSolution(true); }, true, UseDegrees);
            Menu_AppendItem(menu, "Radians", (s, e) => { UseDegrees = false; ExpireSolution(true); }, true, !UseDegrees);
        }

        /// <summary>A parameter can hold angles: the user picks degrees or radians; components read UseDegrees and convert.</summary>
        public bool AngleParameter { get; set; }
        public bool UseDegrees { get; set; }
        protected void Menu_AppendDestroyPersistent(ToolStripDropDown menu) =>
            Menu_AppendItem(menu, "Clear values", (s, e) => { ClearPersistentData(); ExpireSolution(true); }, PersistentDataCount > 0);
        /// <summary>Copies the data that flows in now into the persistent data and drops the wires.</summary>
        protected void Menu_AppendInternaliseData(ToolStripDropDown menu) =>
            Menu_AppendItem(menu, "Internalise data", (s, e) =>
            {
                var data = VolatileData.Duplicate();
                PersistentData.Clear();
                PersistentData.MergeStructure(data);
                RemoveAllSources();
                ExpireSolution(true);
            }, SourceCount > 0);
        /// <summary>Places a floating parameter holding the persistent data and wires it in; needs a document.</summary>
        protected void Menu_AppendExtractParameter(ToolStripDropDown menu) =>
            Menu_AppendItem(menu, "Extract parameter", (s, e) =>
            {
                var doc = OnPingDocument();
                if (doc == null || !(System.Activator.CreateInstance(GetType()) is GH_PersistentParam<T> p)) return;
                p.PersistentData.MergeStructure(PersistentData.Duplicate());
                doc.AddObject(p, false);
                ClearPersistentData();
                AddSource(p);
                ExpireSolution(true);
            }, PersistentDataCount > 0);
    }

    /// <summary>A persistent parameter of geometry.</summary>
    public abstract partial class GH_PersistentGeometryParam<T> : GH_PersistentParam<T> where T : class, IGH_GeometricGoo
    {
        protected GH_PersistentGeometryParam(IGH_InstanceDescription tag) : base(tag) { }
        protected GH_PersistentGeometryParam(string name, string nickname, string description, string category, string subcategory)
            : base(name, nickname, description, category, subcategory) { }
    }
}
