/*
 * Modal dialog for a material name, which can be typed into the text box or chosen through the
 * catalog control, with the two kept in step. OnShown loads SelectedMaterial into the text box.
 * The catalog control is seeded from the text box when its select button is clicked, and its
 * result is written back when selection is done. Only OK writes SelectedMaterial, trimmed. When
 * the form closes, a non-public list on the catalog control is cleared through reflection, and any
 * exception there is swallowed.
 */
using System;
using System.Windows.Forms;
using Tekla.Structures.Dialog;
using Tekla.Structures.Dialog.UIControls;


namespace AllaTo.Catalog
{
    public partial class MaterialCatalogForm : ApplicationFormBase
    {
        #region Properties

        public string SelectedMaterial { get; set; }

        #endregion


        #region Constructors

        public MaterialCatalogForm()
        {
            InitializeComponent();
        }

        #endregion


        #region Events

        protected override void OnShown(EventArgs e)
        {
            // Done on each show rather than in the constructor, because one instance is reused and
            // SelectedMaterial is set again before every show.
            tb_Material.Text = SelectedMaterial;
            tb_Material.Focus();

            base.OnShown(e);
        }

        void materialCatalog_SelectClicked(object sender, EventArgs e)
        {
            materialCatalog.SelectedMaterial = tb_Material.Text;
        }

        void materialCatalog_SelectionDone(object sender, EventArgs e)
        {
            tb_Material.Text = materialCatalog.SelectedMaterial;
        }

        void b_OK_Click(object sender, EventArgs e)
        {
            // Leading and trailing spaces are removed, so "  S235 " is returned as "S235".
            SelectedMaterial = tb_Material.Text.Trim();
            DialogResult = DialogResult.OK;
            Close();
        }

        void b_Cancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        private void MaterialCatalogForm_FormClosed(object sender, FormClosedEventArgs e)
        {
            try
            {
                var materialList=materialCatalog.GetType().GetProperty("MaterialList", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).GetValue(materialCatalog);
                ((dynamic)materialList).Clear();
            }
            catch
            { }
        }

        #endregion
    }
}
