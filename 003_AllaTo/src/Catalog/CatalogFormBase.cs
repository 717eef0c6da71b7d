using System;
using System.Drawing;
using System.Windows.Forms;
using Tekla.Structures.Dialog;

namespace AllaTo.Catalog
{
    /// <summary>
    /// The layout the catalog dialogs share: a text box with the current value, a catalog picker
    /// beside it, and OK and Cancel. OK keeps the trimmed text; Cancel keeps the value shown.
    /// </summary>
    public class CatalogFormBase : ApplicationFormBase
    {
        protected readonly TextBox tb_Value = new TextBox { Location = new Point(17, 22), Size = new Size(404, 29), Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right };
        protected readonly Button b_OK = new Button { Text = "OK", Location = new Point(17, 100), Size = new Size(138, 42), Anchor = AnchorStyles.Bottom | AnchorStyles.Left };
        protected readonly Button b_Cancel = new Button { Text = "Cancel", Location = new Point(458, 100), Size = new Size(138, 42), Anchor = AnchorStyles.Bottom | AnchorStyles.Right };

        protected CatalogFormBase(string title, Control picker)
        {
            Text = title;
            ClientSize = new Size(612, 159);
            FormBorderStyle = FormBorderStyle.SizableToolWindow;
            picker.Location = new Point(435, 20);
            picker.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            Controls.AddRange(new[] { picker, tb_Value, b_OK, b_Cancel });
            AcceptButton = b_OK;
            b_OK.Click += (s, e) => { Accept(tb_Value.Text.Trim()); DialogResult = DialogResult.OK; Close(); };
            b_Cancel.Click += (s, e) => { DialogResult = DialogResult.Cancel; Close(); };
        }

        /// <summary>The text shown when the dialog opens.</summary>
        protected virtual string Current => "";
        /// <summary>Takes the text that OK accepted.</summary>
        protected virtual void Accept(string text) { }

        protected override void OnShown(EventArgs e)
        {
            tb_Value.Text = Current;
            tb_Value.Focus();
            base.OnShown(e);
        }
    }
}
