/*
 * Extends the Grasshopper string parameter with an optional list of preset strings offered in its
 * right-click menu. Presets are added through AddFixedString or AddFixedStrings, which keep the
 * list free of case-insensitive duplicates. Once any exist, AppendAdditionalMenuItems rebuilds the
 * menu with one entry per preset, and choosing an entry replaces the persistent data with that
 * single string and re-solves. With no presets the standard string menu is shown unchanged.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Grasshopper.GUI;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;

namespace AllaTo.Types
{
    public class Param_FixedString : Param_String
    {
        #region Parameters

        /// <summary>
        /// Null until the first preset is added and again after ClearFixedStrings; HasFixedStrings
        /// and StringExists both treat null as an empty list.
        /// </summary>
        private List<string> _fixedStrings;

        public List<string> FixedStrings { get => _fixedStrings; private set => _fixedStrings = value; }

        public bool HasFixedStrings => _fixedStrings == null ? false : _fixedStrings.Count > 0;

        #endregion

        #region Constructors

        /// <summary>
        /// Copies name, nickname and description from the supplied description; access and default
        /// value are set by the chained overloads below.
        /// </summary>
        public Param_FixedString(IGH_InstanceDescription tag) : base()
        {
            Name = tag.Name;
            NickName = tag.NickName;
            Description = tag.Description;
        }

        public Param_FixedString(IGH_InstanceDescription tag, GH_ParamAccess access)
            : this(tag)
        {
            Access = access;
        }

        public Param_FixedString(IGH_InstanceDescription tag, GH_ParamAccess access, object @default)
            : this(tag, access)
        {
            SetPersistentData(@default);
        }

        #endregion

        #region Methods

        public override void AppendAdditionalMenuItems(ToolStripDropDown menu)
        {
            if (!HasFixedStrings)
            {
                base.AppendAdditionalMenuItems(menu);
                return;
            }

            Menu_AppendWireDisplay(menu);
            Menu_AppendDisconnectWires(menu);
            Menu_AppendReverseParameter(menu);
            Menu_AppendFlattenParameter(menu);
            Menu_AppendGraftParameter(menu);
            Menu_AppendSimplifyParameter(menu);

            GH_DocumentObject.Menu_AppendSeparator(menu);

            if (Kind == GH_ParamKind.floating || Kind == GH_ParamKind.input)
            {
                string currentValue = null;
                // A preset is shown checked only when nothing is wired in and exactly one
                // persistent value exists; with wires or several values no entry is ticked.
                if (SourceCount == 0 && PersistentDataCount == 1)
                {
                    var goo = PersistentData.get_FirstItem(true);
                    if (goo != null)
                    {
                        currentValue = goo.Value;
                    }
                }

                foreach (string str in _fixedStrings)
                {
                    // Entries are enabled only when the parameter has no sources, since wired
                    // input supplies the data instead of the persistent value.
                    ToolStripMenuItem menuItem = GH_DocumentObject.Menu_AppendItem(menu, str, Menu_NamedValueClicked, SourceCount == 0, str == currentValue);
                    menuItem.Tag = str;
                }
            }

            GH_DocumentObject.Menu_AppendSeparator(menu);

            // Finally, add the persistent data menu.
            Menu_AppendDestroyPersistent(menu);
            Menu_AppendInternaliseData(menu);
            Menu_AppendExtractParameter(menu);
        }

        private void Menu_NamedValueClicked(object sender, EventArgs e)
        {
            ToolStripMenuItem menuItem = sender as ToolStripMenuItem;
            if (menuItem == null || !(menuItem.Tag is string)) return;

            string value = (string)menuItem.Tag;
            // Undo is recorded before the data changes so the previous value can be restored, and
            // expiring afterwards sends the new string downstream.
            RecordUndoEvent("Set: " + value);
            PersistentData.Clear();
            PersistentData.Append(new GH_String(value));
            ExpireSolution(true);
        }

        /// <summary>
        /// Adds a string value to the fixed strings collection.
        /// </summary>
        public void AddFixedString(string value)
        {
            if (_fixedStrings == null) _fixedStrings = new List<string>();

            // Walks backwards so RemoveAt does not shift entries still to be visited. Any entry
            // equal ignoring case is removed before appending, so the newest spelling moves to the
            // end: with Top, Bottom, adding top gives Bottom, top.
            for (int i = _fixedStrings.Count - 1; i >= 0; i--)
                if (_fixedStrings[i].Equals(value, StringComparison.OrdinalIgnoreCase))
                    _fixedStrings.RemoveAt(i);

            _fixedStrings.Add(value);
        }

        /// <summary>
        /// Adds all values in a string collection to the fixed strings collection.
        /// </summary>
        public void AddFixedStrings(IList<string> values)
        {
            foreach (string str in values) AddFixedString(str);
        }

        /// <summary>
        /// Removes all values from the current fixed strings collection.
        /// </summary>
        public void ClearFixedStrings()
        {
            _fixedStrings = null;
        }

        /// <summary>
        /// Uses the list's default case-sensitive comparison, so after adding Top,
        /// StringExists("top") returns false.
        /// </summary>
        public bool StringExists(string value)
        {
            return _fixedStrings != null && _fixedStrings.Contains(value);
        }

        #endregion

        #region Properties

        public override Guid ComponentGuid
        {
            get { return new Guid("{b803aa0f-e59f-42eb-80ba-4b7ea9c2eaa4}"); }
        }

        #endregion
    }
}
