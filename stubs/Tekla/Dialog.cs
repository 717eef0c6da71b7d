// Stand-in for the structural CAD program's API: dialog base, catalog picker controls (a drop-down list of the catalog's names) and environment files.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace Tekla.Structures.Dialog
{
    // Designer helper that binds controls to attribute names; the stand-in only records them.
    public partial class StructuresExtender
    {
        readonly Dictionary<(object, string), string> _names = new Dictionary<(object, string), string>();
        public void SetAttributeName(object control, string name) => _names[(control, "name")] = name;
        public void SetAttributeTypeName(object control, string name) => _names[(control, "type")] = name;
        public void SetBindPropertyName(object control, string name) => _names[(control, "bind")] = name;
    }

    public partial class ApplicationFormBase : Form
    {
        protected StructuresExtender structuresExtender = new StructuresExtender();
    }
}

namespace Tekla.Structures.Dialog.UIControls
{
    // A drop-down of the catalog's names: opening it raises SelectClicked, choosing a name sets the selection and raises SelectionDone.
    public partial class CatalogPicker : UserControl
    {
        readonly ComboBox _list = new ComboBox { Dock = DockStyle.Fill, DropDownStyle = ComboBoxStyle.DropDownList };
        public event EventHandler SelectClicked;
        public event EventHandler SelectionDone;
        protected string Selected { get; set; } = "";
        protected CatalogPicker(Func<IEnumerable<string>> names)
        {
            Controls.Add(_list);
            void Fill() { _list.Items.Clear(); _list.Items.AddRange(names().ToArray<object>()); }
            Fill();
            _list.DropDown += (s, e) => { Fill(); SelectClicked?.Invoke(this, e); };
            _list.SelectedIndexChanged += (s, e) => { if (_list.SelectedItem == null) return; Selected = (string)_list.SelectedItem; SelectionDone?.Invoke(this, e); };
        }
    }

    public partial class MaterialCatalog : CatalogPicker
    {
        public MaterialCatalog() : base(() => Catalogs.CatalogData.Materials) { }
        public string SelectedMaterial { get => Selected; set => Selected = value; }
    }

    public partial class ProfileCatalog : CatalogPicker
    {
        public ProfileCatalog() : base(() => Catalogs.CatalogData.Profiles.Keys) { }
        public string SelectedProfile { get => Selected; set => Selected = value; }
    }

    public partial class ShapeCatalog : CatalogPicker
    {
        public ShapeCatalog() : base(() => Catalogs.CatalogData.Shapes.Select(x => x.Name).ToList()) { }
        public string SelectedShape { get => Selected; set => Selected = value; }
    }

    public static partial class EnvironmentFiles
    {
        public static List<string> GetStandardPropertyFileDirectories() => new List<string> { Model.Model.Path };
        // Names (without extension) of the files with that extension in the directories.
        public static List<string> GetMultiDirectoryFileList(List<string> directories, string extension) =>
            directories.Where(Directory.Exists).SelectMany(d => Directory.GetFiles(d, "*." + extension))
                .Select(Path.GetFileNameWithoutExtension).Distinct().ToList();
    }
}

namespace Tekla.Structures.Dialog.UIControls.LocalizeForm
{
    public static partial class Localization
    {
        // Texts are shown as written.
        public static void Localize(Control control) { }
    }
}
