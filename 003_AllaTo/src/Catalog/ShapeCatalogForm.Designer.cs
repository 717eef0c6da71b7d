namespace AllaTo.Catalog
{
    partial class ShapeCatalogForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.shapeCatalog = new Tekla.Structures.Dialog.UIControls.ShapeCatalog();
            this.tb_Shape = new System.Windows.Forms.TextBox();
            this.b_OK = new System.Windows.Forms.Button();
            this.b_Cancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // shapeCatalog
            // 
            this.shapeCatalog.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.structuresExtender.SetAttributeName(this.shapeCatalog, null);
            this.structuresExtender.SetAttributeTypeName(this.shapeCatalog, null);
            this.shapeCatalog.BackColor = System.Drawing.Color.Transparent;
            this.structuresExtender.SetBindPropertyName(this.shapeCatalog, null);
            this.shapeCatalog.Location = new System.Drawing.Point(435, 20);
            this.shapeCatalog.Margin = new System.Windows.Forms.Padding(11, 11, 11, 11);
            this.shapeCatalog.Name = "shapeCatalog";
            this.shapeCatalog.SelectedShape = "";
            this.shapeCatalog.Size = new System.Drawing.Size(161, 42);
            this.shapeCatalog.TabIndex = 7;
            this.shapeCatalog.SelectClicked += new System.EventHandler(this.shapeCatalog_SelectClicked);
            this.shapeCatalog.SelectionDone += new System.EventHandler(this.shapeCatalog_SelectionDone);
            // 
            // tb_Shape
            // 
            this.tb_Shape.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.structuresExtender.SetAttributeName(this.tb_Shape, null);
            this.structuresExtender.SetAttributeTypeName(this.tb_Shape, null);
            this.structuresExtender.SetBindPropertyName(this.tb_Shape, null);
            this.tb_Shape.Location = new System.Drawing.Point(17, 22);
            this.tb_Shape.Margin = new System.Windows.Forms.Padding(6, 6, 6, 6);
            this.tb_Shape.Name = "tb_Shape";
            this.tb_Shape.Size = new System.Drawing.Size(404, 29);
            this.tb_Shape.TabIndex = 8;
            // 
            // b_OK
            // 
            this.b_OK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.structuresExtender.SetAttributeName(this.b_OK, null);
            this.structuresExtender.SetAttributeTypeName(this.b_OK, null);
            this.structuresExtender.SetBindPropertyName(this.b_OK, null);
            this.b_OK.Location = new System.Drawing.Point(17, 100);
            this.b_OK.Margin = new System.Windows.Forms.Padding(6, 6, 6, 6);
            this.b_OK.Name = "b_OK";
            this.b_OK.Size = new System.Drawing.Size(138, 42);
            this.b_OK.TabIndex = 9;
            this.b_OK.Text = "OK";
            this.b_OK.UseVisualStyleBackColor = true;
            this.b_OK.Click += new System.EventHandler(this.b_OK_Click);
            // 
            // b_Cancel
            // 
            this.b_Cancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.structuresExtender.SetAttributeName(this.b_Cancel, null);
            this.structuresExtender.SetAttributeTypeName(this.b_Cancel, null);
            this.structuresExtender.SetBindPropertyName(this.b_Cancel, null);
            this.b_Cancel.Location = new System.Drawing.Point(458, 100);
            this.b_Cancel.Margin = new System.Windows.Forms.Padding(6, 6, 6, 6);
            this.b_Cancel.Name = "b_Cancel";
            this.b_Cancel.Size = new System.Drawing.Size(138, 42);
            this.b_Cancel.TabIndex = 10;
            this.b_Cancel.Text = "Cancel";
            this.b_Cancel.UseVisualStyleBackColor = true;
            this.b_Cancel.Click += new System.EventHandler(this.b_Cancel_Click);
            // 
            // ShapeCatalogForm
            // 
            this.AcceptButton = this.b_OK;
            this.structuresExtender.SetAttributeName(this, null);
            this.structuresExtender.SetAttributeTypeName(this, null);
            this.AutoScaleDimensions = new System.Drawing.SizeF(11F, 24F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.structuresExtender.SetBindPropertyName(this, null);
            this.ClientSize = new System.Drawing.Size(612, 159);
            this.Controls.Add(this.b_Cancel);
            this.Controls.Add(this.b_OK);
            this.Controls.Add(this.tb_Shape);
            this.Controls.Add(this.shapeCatalog);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
            this.Margin = new System.Windows.Forms.Padding(6, 6, 6, 6);
            this.MinimumSize = new System.Drawing.Size(400, 200);
            this.Name = "ShapeCatalogForm";
            this.Text = "Set Shape";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion

        private Tekla.Structures.Dialog.UIControls.ShapeCatalog shapeCatalog;
        private System.Windows.Forms.TextBox tb_Shape;
        private System.Windows.Forms.Button b_OK;
        private System.Windows.Forms.Button b_Cancel;
    }
}
