/*
 * Defines two Grasshopper parameters whose values come from preset choices. RotationParam adds
 * four context-menu items, and the Tag of the chosen item becomes its persistent number. EnumParam
 * registers each TEnum pair from EnumHelpers as a named integer and turns incoming data into that
 * member's integer. Both copy name, nickname and description from the given description. Their
 * constructors chain so that access is set next and an optional default last.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Parameters;
using AllaTo.Tools;

namespace AllaTo.Types
{
    public class RotationParam : Param_Number
    {
        /// <summary>
        /// These four item instances are reused on every right-click, so their Click subscriptions
        /// and Checked flags carry over between menus. Each Tag is the number stored when its item
        /// is chosen; for example, BACK stores 90.0.
        /// </summary>
        private List<System.Windows.Forms.ToolStripMenuItem> _rotationParameterMenuItems =
            new List<System.Windows.Forms.ToolStripMenuItem>()
            {
                new System.Windows.Forms.ToolStripMenuItem()
                {
                    Name = "FRONT", Checked = false,
                    Tag = 270.0,
                    Text = "FRONT"
                },
                new System.Windows.Forms.ToolStripMenuItem()
                {
                    Name = "TOP", Checked = false,
                    Tag = 0.0,
                    Text = "TOP"
                },
                new System.Windows.Forms.ToolStripMenuItem()
                {
                    Name = "BACK", Checked = false,
                    Tag = 90.0,
                    Text = "BACK"
                },
                new System.Windows.Forms.ToolStripMenuItem()
                {
                    Name = "BELOW", Checked = false,
                    Tag = 180.0,
                    Text = "BELOW"
                }
            };
        public RotationParam(IGH_InstanceDescription tag): base()
        {
            Name = tag.Name;
            NickName = tag.NickName;
            Description = tag.Description;
        }
        public RotationParam(IGH_InstanceDescription tag, GH_ParamAccess access) : this(tag)
        {
            Access = access;
        }
        public RotationParam(IGH_InstanceDescription tag, GH_ParamAccess access, object @default) : this(tag, access)
        {
            SetPersistentData(@default);
        }
        public override void AppendAdditionalMenuItems(System.Windows.Forms.ToolStripDropDown menu)
        {
            base.AppendAdditionalMenuItems(menu);
            GH_DocumentObject.Menu_AppendSeparator(menu);
            foreach (var menuItem in _rotationParameterMenuItems)
            {
                // Removing the handler before adding it keeps exactly one subscription per item,
                // even though the same instances join a new menu each time.
                menuItem.Click -= new EventHandler(RotationMenuItem_Clicked);
                menuItem.Click += new EventHandler(RotationMenuItem_Clicked);

                menu.Items.Add(menuItem);
                menuItem.Checked = false;
                // An item is ticked only when there is exactly one persistent value and it equals
                // that item's Tag. With no values, several values or a typed-in 45.0, nothing is
                // ticked.
                if (this.PersistentData.DataCount == 1)
                {
                    double value = this.PersistentData.First().Value;
                    if (menuItem.Tag != null && (double)menuItem.Tag == value)
                    {
                        menuItem.Checked = true;
                    }
                }
                // While a wire is connected, the presets are greyed out.
                if (SourceCount > 0)
                {
                    menuItem.Enabled = false;
                }
                else
                {
                    menuItem.Enabled = true;
                }
            }
        }
        /// <summary>
        /// Clears every tick, ticks the clicked item and replaces the persistent data with its Tag.
        /// It then expires the solution so that dependent components recompute.
        /// </summary>
        private void RotationMenuItem_Clicked(object sender, EventArgs e)
        {
            System.Windows.Forms.ToolStripMenuItem menuItem = sender as System.Windows.Forms.ToolStripMenuItem;
            foreach (var item in _rotationParameterMenuItems)
            {
                item.Checked = false;
            }
            menuItem.Checked = true;
            PersistentData.Clear();
            SetPersistentData(menuItem.Tag);
            ExpireSolution(true);
        }
        public override Guid ComponentGuid
        {
            get { return new Guid("8b54207d-9879-4296-b849-9e31cda87ed4"); }
        }
    }

    public class EnumParam<TEnum> :
        Param_Integer
        where TEnum: struct, IConvertible
    {
        public EnumParam(IGH_InstanceDescription tag) : base()
        {
            Name = tag.Name;
            NickName = tag.NickName;
            Description = tag.Description;
            // Each key/value pair becomes a named integer value of the underlying integer
            // parameter.
            foreach (var item in EnumHelpers.GetKeyValues<TEnum>())
            {
                AddNamedValue(item.Value, item.Key);
            }
        }
        public EnumParam(IGH_InstanceDescription tag, GH_ParamAccess access) : this(tag)
        {
            Access = access;
        }
        public EnumParam(IGH_InstanceDescription tag, GH_ParamAccess access, object @default) : this(tag, access)
        {
            SetPersistentData(@default);
        }
        protected override GH_Integer PreferredCast(object data)
        {
            var value = EnumHelpers.ObjectToEnumValue<TEnum>(data);
            // Data that EnumHelpers cannot map to a TEnum member becomes -1, so the cast still
            // yields an integer.
            return new GH_Integer(value.HasValue ? Convert.ToInt32(value) : -1);
        }
        public override Guid ComponentGuid
        {
            get { return new Guid("14d4594f-83f7-4896-8451-80a7ee47c656"); }
        }
    }
}
