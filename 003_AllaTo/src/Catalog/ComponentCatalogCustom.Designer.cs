using System.Windows.Forms;

namespace AllaTo.Catalog
{
    partial class ComponentCatalogCustom
    {
        /// <summary>
        /// UI used to select the Component.
        /// </summary>
        private Button selectButton;

        /// <summary>
        /// The designer cannot be loaded if the Form is opened
        ///  by using InitializeComponent
        /// </summary>
        private void InitializeComponent()
        {
            this.selectButton = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // selectButton
            // 
            this.selectButton.Font = new System.Drawing.Font("Microsoft Sans Serif", 6F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.selectButton.Location = new System.Drawing.Point(3, 3);
            this.selectButton.Name = "selectButton";
            this.selectButton.Size = new System.Drawing.Size(20, 20);
            this.selectButton.TabIndex = 0;
            this.selectButton.Text = "...";
            this.selectButton.UseVisualStyleBackColor = true;
            this.selectButton.Click += new System.EventHandler(this.OnSelectClicked);
            // 
            // ComponentCatalog
            // 
            this.Controls.Add(this.selectButton);
            this.Name = "ComponentCatalog";
            this.Size = new System.Drawing.Size(26, 26);

            this.ResumeLayout(false);
        }
    }
}
