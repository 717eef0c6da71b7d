// Stand-in for the host SDK: the context menu of parameters and the persistent-data prompts.
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;

namespace Grasshopper.Kernel
{
    public enum GH_GetterResult { success, cancel, accept }

    public abstract partial class GH_Param<T>
    {
        public override bool AppendMenuItems(ToolStripDropDown menu)
        {
            AppendAdditionalMenuItems(menu);
            return true;
        }
        public virtual void AppendAdditionalMenuItems(ToolStripDropDown menu) { }

        /// <summary>No canvas here: the wire display item has no effect.</summary>
        public void Menu_AppendWireDisplay(ToolStripDropDown menu) => Menu_AppendItem(menu, "Wire Display");
        public void Menu_AppendDisconnectWires(ToolStripDropDown menu) =>
            Menu_AppendItem(menu, "Disconnect", (s, e) => { RemoveAllSources(); ExpireSolution(true); }, SourceCount > 0);
    }

    public abstract partial class GH_PersistentParam<T>
    {
        protected virtual GH_GetterResult Prompt_Singular(ref T value) => GH_GetterResult.cancel;
        protected virtual GH_GetterResult Prompt_Plural(ref List<T> values) => GH_GetterResult.cancel;
        public void RecordPersistentDataEvent(string name) => RecordUndoEvent(name);

        public void Menu_AppendDestroyPersistent(ToolStripDropDown menu) =>
            Menu_AppendItem(menu, "Clear values", (s, e) => { ClearPersistentData(); ExpireSolution(true); }, PersistentDataCount > 0);

        /// <summary>Copies the current data into the stored data and drops the wires.</summary>
        public void Menu_AppendInternaliseData(ToolStripDropDown menu) =>
            Menu_AppendItem(menu, "Internalise data", (s, e) =>
            {
                ClearPersistentData();
                foreach (var path in m_data.Paths) PersistentData.AppendRange(m_data.get_Branch(path), path);
                RemoveAllSources();
                ExpireSolution(true);
            }, SourceCount > 0);

        /// <summary>Places a floating copy of this parameter that holds its stored data and feeds it.</summary>
        public void Menu_AppendExtractParameter(ToolStripDropDown menu) =>
            Menu_AppendItem(menu, "Extract parameter", (s, e) =>
            {
                var doc = OnPingDocument();
                if (doc == null || Kind != GH_ParamKind.input) return;
                var p = (GH_PersistentParam<T>)System.Activator.CreateInstance(GetType());
                p.SetPersistentData(PersistentData.AllData(false));
                ClearPersistentData();
                doc.AddObject(p, false);
                AddSource(p);
                ExpireSolution(true);
            }, Kind == GH_ParamKind.input);
    }
}
