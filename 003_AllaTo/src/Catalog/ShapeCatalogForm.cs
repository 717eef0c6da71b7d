/*
 * Modal dialog for a shape name, which can be typed or chosen with the catalog control. The text
 * box is the single source of truth: it is loaded from SelectedShape on each show, pushed into the
 * control when its select button is clicked, and refreshed when selection is done. OK stores the
 * trimmed text. Cancel leaves SelectedShape unchanged.
 */
using System;
using System.Windows.Forms;
using Tekla.Structures.Dialog;
using Tekla.Structures.Dialog.UIControls;


namespace AllaTo.Catalog
{
    public partial class ShapeCatalogForm : ApplicationFormBase
    {
        #region Properties

        public string SelectedShape { get; set; }

        #endregion


        #region Constructors

        public ShapeCatalogForm()
        {
            InitializeComponent();
        }

        #endregion


        #region Events

        protected override void OnShown(EventArgs e)
        {
            tb_Shape.Text = SelectedShape;
            tb_Shape.Focus();

            base.OnShown(e);
        }

        void shapeCatalog_SelectClicked(object sender, EventArgs e)
        {
            // Seeds the catalog control with whatever is typed, so the control opens on that
            // shape.
            shapeCatalog.SelectedShape = tb_Shape.Text;
        }

        void shapeCatalog_SelectionDone(object sender, EventArgs e)
        {
            tb_Shape.Text = shapeCatalog.SelectedShape;
        }

        void b_OK_Click(object sender, EventArgs e)
        {
            SelectedShape = tb_Shape.Text.Trim();
            DialogResult = DialogResult.OK;
            Close();
        }

        void b_Cancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        #endregion
    }
}
