// Stand-in for the structural CAD program's API: dialog base, catalog picker controls and environment files; dialogs show no window.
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
        // No window: the dialog is accepted as it stands, so the caller gets what was preselected.
        public new DialogResult ShowDialog() => DialogResult = DialogResult.OK;
    }
}

namespace Tekla.Structures.Dialog.UIControls
{
    public partial class MaterialCatalog : UserControl
    {
        public string SelectedMaterial { get; set; } = "";
        public event EventHandler SelectClicked;
        public event EventHandler SelectionDone;
        List<string> MaterialList { get; } = Catalogs.CatalogData.Materials.ToList();
    }

    public partial class ProfileCatalog : UserControl
    {
        public string SelectedProfile { get; set; } = "";
        public event EventHandler SelectClicked;
        public event EventHandler SelectionDone;
    }

    public partial class ShapeCatalog : UserControl
    {
        public string SelectedShape { get; set; } = "";
        public event EventHandler SelectClicked;
        public event EventHandler SelectionDone;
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
