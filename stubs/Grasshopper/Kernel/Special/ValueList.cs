// Stand-in for the host SDK's value list: a floating object whose selected items' expressions are its data.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using GH_IO.Serialization;
using Grasshopper.Kernel.Types;

namespace Grasshopper.Kernel.Special
{
    public enum GH_ValueListMode { DropDown, CheckList, Sequence, Cycle }

    public partial class GH_ValueListItem
    {
        public GH_ValueListItem(string name, string expression) { Name = name; Expression = expression; }
        public string Name { get; set; }
        public string Expression { get; set; }
        public bool Selected { get; set; }

        /// <summary>The expression's value: quoted text, a boolean, an integer or a number (else the text itself).</summary>
        public IGH_Goo Value
        {
            get
            {
                // The host evaluates the expression with its expression parser, so an expression
                // such as 2+3 gives 5, while this stub gives the text "2+3" back as a string.
                var e = (Expression ?? string.Empty).Trim();
                if (e.Length >= 2 && e[0] == '"' && e[e.Length - 1] == '"') return new GH_String(e.Substring(1, e.Length - 2));
                if (bool.TryParse(e, out var b)) return new GH_Boolean(b);
                if (int.TryParse(e, NumberStyles.Integer, CultureInfo.InvariantCulture, out var i)) return new GH_Integer(i);
                if (double.TryParse(e, NumberStyles.Float, CultureInfo.InvariantCulture, out var d)) return new GH_Number(d);
                return new GH_String(e);
            }
        }
    }

    public partial class GH_ValueList : GH_PersistentParam<IGH_Goo>
    {
        public GH_ValueList() : base(new GH_InstanceDescription("Value List", "List", "Provides a list of preset values to choose from", "Params", "Input")) { }
        public override Guid ComponentGuid => new Guid("00027467-0d24-4fa7-b178-8dc0ac5f42ec");
        public List<GH_ValueListItem> ListItems { get; } = new List<GH_ValueListItem>();
        public GH_ValueListMode ListMode { get; set; } = GH_ValueListMode.DropDown;
        /// <summary>The selected items; with none selected, the first item counts as selected.</summary>
        public List<GH_ValueListItem> SelectedItems
        {
            get
            {
                var s = ListItems.Where(i => i.Selected).ToList();
                return s.Count > 0 || ListItems.Count == 0 ? s : new List<GH_ValueListItem> { ListItems[0] };
            }
        }
        public GH_ValueListItem FirstSelectedItem => SelectedItems.FirstOrDefault();
        public void SelectItem(int index) { for (int i = 0; i < ListItems.Count; i++) ListItems[i].Selected = i == index; ExpireSolution(true); }

        /// <summary>The canvas drop-down picks an item; here the menu lists the items to pick.</summary>
        public override void AppendAdditionalMenuItems(System.Windows.Forms.ToolStripDropDown menu)
        {
            for (int i = 0; i < ListItems.Count; i++)
            {
                var index = i;
                Menu_AppendItem(menu, ListItems[i].Name, (s, e) => SelectItem(index), true, SelectedItems.Contains(ListItems[i]));
            }
        }
        public override void CreateAttributes() => m_attributes = new GH_ValueListAttributes(this);
        protected override void CollectVolatileData_Custom() => m_data.AppendRange(SelectedItems.Select(i => i.Value));

        public override bool Write(GH_IWriter writer)
        {
            // The list mode is neither written here nor read back, so a reloaded list falls back
            // to DropDown, while the host keeps a list's mode in the file.
            writer.SetInt32("ListCount", ListItems.Count);
            for (int i = 0; i < ListItems.Count; i++)
            {
                var c = writer.CreateChunk("ListItem", i);
                c.SetString("Name", ListItems[i].Name);
                c.SetString("Expression", ListItems[i].Expression);
                c.SetBoolean("Selected", ListItems[i].Selected);
            }
            return base.Write(writer);
        }
        public override bool Read(GH_IReader reader)
        {
            if (reader.ItemExists("ListCount"))
            {
                ListItems.Clear();
                for (int i = 0, n = reader.GetInt32("ListCount"); i < n; i++)
                {
                    var c = reader.FindChunk("ListItem", i);
                    ListItems.Add(new GH_ValueListItem(c.GetString("Name"), c.GetString("Expression")) { Selected = c.GetBoolean("Selected") });
                }
            }
            return base.Read(reader);
        }
    }

    public partial class GH_ValueListAttributes : GH_Attributes<GH_ValueList>
    {
        public GH_ValueListAttributes(GH_ValueList owner) : base(owner) { }
    }
}
