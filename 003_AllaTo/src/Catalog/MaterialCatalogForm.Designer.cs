namespace AllaTo.Catalog
{
    partial class MaterialCatalogForm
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
            this.tb_Material = new System.Windows.Forms.TextBox();
            this.b_OK = new System.Windows.Forms.Button();
            this.b_Cancel = new System.Windows.Forms.Button();
            this.materialCatalog = new Tekla.Structures.Dialog.UIControls.MaterialCatalog();
            this.SuspendLayout();
            // 
            // tb_Material
            // 
            this.tb_Material.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.structuresExtender.SetAttributeName(this.tb_Material, null);
            this.structuresExtender.SetAttributeTypeName(this.tb_Material, null);
            this.structuresExtender.SetBindPropertyName(this.tb_Material, null);
            this.tb_Material.Location = new System.Drawing.Point(17, 22);
            this.tb_Material.Margin = new System.Windows.Forms.Padding(6);
            this.tb_Material.Name = "tb_Material";
            this.tb_Material.Size = new System.Drawing.Size(404, 29);
            this.tb_Material.TabIndex = 8;
            // 
            // b_OK
            // 
            this.b_OK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.structuresExtender.SetAttributeName(this.b_OK, null);
            this.structuresExtender.SetAttributeTypeName(this.b_OK, null);
            this.structuresExtender.SetBindPropertyName(this.b_OK, null);
            this.b_OK.Location = new System.Drawing.Point(17, 100);
            this.b_OK.Margin = new System.Windows.Forms.Padding(6);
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
            this.b_Cancel.Margin = new System.Windows.Forms.Padding(6);
            this.b_Cancel.Name = "b_Cancel";
            this.b_Cancel.Size = new System.Drawing.Size(138, 42);
            this.b_Cancel.TabIndex = 10;
            this.b_Cancel.Text = "Cancel";
            this.b_Cancel.UseVisualStyleBackColor = true;
            this.b_Cancel.Click += new System.EventHandler(this.b_Cancel_Click);
            // 
            // materialCatalog
            // 
            this.materialCatalog.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.structuresExtender.SetAttributeName(this.materialCatalog, null);
            this.structuresExtender.SetAttributeTypeName(this.materialCatalog, null);
            this.materialCatalog.BackColor = System.Drawing.Color.Transparent;
            this.structuresExtender.SetBindPropertyName(this.materialCatalog, null);
            this.materialCatalog.Location = new System.Drawing.Point(435, 20);
            this.materialCatalog.Margin = new System.Windows.Forms.Padding(11);
            this.materialCatalog.Name = "materialCatalog";
            this.materialCatalog.SelectedMaterial = "";
            this.materialCatalog.Size = new System.Drawing.Size(161, 42);
            this.materialCatalog.TabIndex = 12;
            this.materialCatalog.SelectClicked += new System.EventHandler(this.materialCatalog_SelectClicked);
            this.materialCatalog.SelectionDone += new System.EventHandler(this.materialCatalog_SelectionDone);
            // 
            // MaterialCatalogForm
            // 
            this.AcceptButton = this.b_OK;
            this.structuresExtender.SetAttributeName(this, null);
            this.structuresExtender.SetAttributeTypeName(this, null);
            this.AutoScaleDimensions = new System.Drawing.SizeF(11F, 24F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.structuresExtender.SetBindPropertyName(this, null);
            this.ClientSize = new System.Drawing.Size(612, 159);
            this.Controls.Add(this.materialCatalog);
            this.Controls.Add(this.b_Cancel);
            this.Controls.Add(this.b_OK);
            this.Controls.Add(this.tb_Material);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
            this.Margin = new System.Windows.Forms.Padding(6);
            this.MinimumSize = new System.Drawing.Size(400, 200);
            this.Name = "MaterialCatalogForm";
            this.Text = "Set Material";
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.MaterialCatalogForm_FormClosed);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion

        private System.Windows.Forms.TextBox tb_Material;
        private System.Windows.Forms.Button b_OK;
        private System.Windows.Forms.Button b_Cancel;
        private Tekla.Structures.Dialog.UIControls.MaterialCatalog materialCatalog;
    }
}
