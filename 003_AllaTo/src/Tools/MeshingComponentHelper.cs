using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using GH_IO.Serialization;
using Grasshopper.GUI.Base;
using Grasshopper.Kernel;
using Rhino;
using Rhino.Geometry;
using ToolStripMenuItem = System.Windows.Forms.ToolStripMenuItem;

namespace AllaTo.Tools
{
    /// <summary>
    /// Represents the meshing parameters to be used together with a SubDDisplayDensity value
    /// </summary>
    public class MeshingParametersEx
    {
        /// <summary>
        /// The MeshingParameters instance
        /// </summary>
        public MeshingParameters MeshingParameters { get; }

        /// <summary>
        /// The SubD display density
        /// </summary>
        public int SubDDisplayDensity { get; }

        public MeshingParametersEx(MeshingParameters meshingParameters, int subDDisplayDensity)
        {
            MeshingParameters = meshingParameters;
            SubDDisplayDensity = subDDisplayDensity;
        }
    }

    /// <summary>
    /// Provides a component helper to add meshing options support.
    /// This helper class provides: Context menu entries, message updates,
    /// Write and Read operations, and serialization of context menu entries.
    /// Additionally, it provides the GetMeshingParameters() method which returns the selected meshing parameters
    /// </summary>
    public class MeshingComponentHelper
    {
        /// <summary>
        /// The class to define a meshing parameters menu item
        /// </summary>
        private class MeshingMenuItem
        {
            /// <summary>
            /// The name of the menu item
            /// </summary>
            public string Name;

            /// <summary>
            /// The current value of the menu item
            /// </summary>
            private bool _checked;

            /// <summary>
            /// The associated Grasshopper param info
            /// </summary>
            public GH_InstanceDescription ParamInfo;

            /// <summary>
            /// The associated menu item reference
            /// </summary>
            public ToolStripMenuItem MenuItem;

            /// <summary>
            /// The associated meshing parameters instance
            /// </summary>
            public MeshingParameters MeshingParameters;

            /// <summary>
            /// The associated SubD display density
            /// </summary>
            public int SubDDisplayDensity;

            /// <summary>
            /// The current value of the menu item.
            /// This value directly represents the Checked value of the ToolStripMenuItem
            /// </summary>
            public bool Checked
            {
                // Before the menu exists, the backing field holds the state, which lets Read and
                // the constructor set it early.
                get => MenuItem?.Checked ?? _checked;
                set
                {
                    if (MenuItem != null) MenuItem.Checked = value;
                    _checked = value;
                }
            }
        }

        private List<MeshingMenuItem> _meshingParameterMenuItems;

        /// <summary>
        /// Gets the current document based meshing parameters
        /// </summary>
        private MeshingParameters _currentDocumentMeshingParameters =>
            MeshingParameters.DocumentCurrentSetting(RhinoDoc.ActiveDoc);

        private GH_Component _component;

        /// <summary>
        /// Initializes a new instance of the MeshingComponentHelper for the specified component.
        /// </summary>
        public MeshingComponentHelper(GH_Component component)
        {
            _component = component;
            // Coarse is the only item checked by default, which gives GetMeshingParameters a match
            // on a fresh component. Minimal and Jagged share the same MeshingParameters and differ
            // only in SubD density.
            _meshingParameterMenuItems = new List<MeshingMenuItem>
            {
                new MeshingMenuItem
                {
                    Name = nameof(ParamInfos.MeshingMinimal),
                    ParamInfo = ParamInfos.MeshingMinimal,
                    Checked = false,
                    MeshingParameters = MeshingParameters.Minimal,
                    SubDDisplayDensity = 2
                },
                new MeshingMenuItem
                {
                    Name = nameof(ParamInfos.MeshingJagged),
                    ParamInfo = ParamInfos.MeshingJagged,
                    Checked = false,
                    MeshingParameters = MeshingParameters.Minimal,
                    SubDDisplayDensity = 3
                },
                new MeshingMenuItem
                {
                    Name = nameof(ParamInfos.MeshingCoarse),
                    ParamInfo = ParamInfos.MeshingCoarse,
                    Checked = true,
                    MeshingParameters = MeshingParameters.FastRenderMesh,
                    SubDDisplayDensity = 4
                },
                new MeshingMenuItem
                {
                    Name = nameof(ParamInfos.MeshingSmooth),
                    ParamInfo = ParamInfos.MeshingSmooth,
                    Checked = false,
                    MeshingParameters = MeshingParameters.QualityRenderMesh,
                    SubDDisplayDensity = 5
                }
            };
        }

        /// <summary>
        /// Adds an additional menu items to the provided menu.
        /// Use this function together with
        /// protected override void AppendAdditionalComponentMenuItems(ToolStripDropDown menu).
        /// </summary>
        public void AppendAdditionalComponentMenuItems(ToolStripDropDown menu)
        {
            foreach (var param in _meshingParameterMenuItems)
            {
                // The menu is rebuilt each time it opens, so each item is given its new
                // ToolStripMenuItem here. The click handler finds the item again by that
                // reference.
                param.MenuItem = GH_DocumentObject.Menu_AppendItem(menu, param.ParamInfo.Name,
                    MeshingParametersMenuItem_Clicked, true, param.Checked);

                param.MenuItem.ToolTipText = param.ParamInfo.Description;
            }
        }

        /// <summary>
        /// Called when one of the meshing parameter menu entries has been clicked.
        /// </summary>
        private void MeshingParametersMenuItem_Clicked(Object sender, System.EventArgs e)
        {
            // The undo event is recorded before any checked state changes, so undo restores the
            // earlier choice.
            var param = _meshingParameterMenuItems.First(m => m.MenuItem == sender as ToolStripMenuItem);
            _component.RecordUndoEvent("Meshing parameters changed to " + param.ParamInfo.NickName);

            // The items act as radio buttons: everything is cleared first so exactly one stays
            // checked.
            foreach (var paramX in _meshingParameterMenuItems)
            {
                paramX.Checked = false;
            }

            param.Checked = true;
            _component.Message = param.ParamInfo.NickName;

            _component.ExpireSolution(true);
        }

        /// <summary>
        /// Called when the sub-d display density digit scroller has been changed.
        /// </summary>
        private void DigitScroller_ValueChanged(Object sender, GH_DigitScrollerEventArgs e)
        {
            var val = (int) e.Value;
            _component.Message = val.ToString();

            _component.ExpireSolution(true);
        }

        /// <summary>
        /// Called when the sub-d display density digit scroller has lost focus.
        /// </summary>
        private void DigitScroller_LostFocus(Object sender, EventArgs e)
        {
            _component.RecordUndoEvent(ParamInfos.SubDDisplayDensity.Name + " Changed");
        }

        /// <summary>
        /// Writes the current status of the context menu items.
        /// Call this function from within the component write method:
        /// public override bool Write(GH_IWriter writer).
        /// </summary>
        public Boolean Write(GH_IWriter writer)
        {
            // Each item is saved under its ParamInfos name, so renaming one of those entries
            // breaks loading of existing files.
            foreach (var param in _meshingParameterMenuItems)
            {
                writer.SetBoolean(param.Name, param.Checked);
            }

            return true;
        }

        /// <summary>
        /// Reads the status of the context menu items.
        /// Call this function from within the component read method:
        /// public override bool Read(GH_IReader reader).
        /// </summary>
        public Boolean Read(GH_IReader reader)
        {
            // Keys missing from the file leave the current state unchanged. If a file has every
            // flag false, nothing is checked and GetMeshingParameters throws.
            foreach (var param in _meshingParameterMenuItems)
            {
                var checked_ = false;
                if (reader.TryGetBoolean(param.Name, ref checked_))
                {
                    param.Checked = checked_;
                }
            }

            return true;
        }

        /// <summary>
        /// Call this function from within GH_Component.SolveInstance(IGH_DataAccess DA)
        /// to get the currently selected meshing parameters.
        /// </summary>
        public MeshingParametersEx GetMeshingParameters()
        {
            // This relies on exactly one item being checked. With none checked, First throws
            // InvalidOperationException.
            MeshingMenuItem param = _meshingParameterMenuItems.First(m => m.Checked == true);

            _component.Message = param.ParamInfo.NickName;

            return new MeshingParametersEx(param.MeshingParameters, param.SubDDisplayDensity);
        }
    }
}
