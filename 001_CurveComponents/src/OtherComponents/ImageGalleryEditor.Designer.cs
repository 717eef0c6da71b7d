using System.Drawing;
using System.Windows.Forms;
using Grasshopper.GUI;

namespace OtherComponents
{
    partial class ImageGalleryEditor
    {
        private System.ComponentModel.IContainer components;
        private Panel ButtonPanel;
        private Button btnOK;
        private Button btnCancel;
        private TextBox UrlsTextBox;
        private TableLayoutPanel tableLayoutPanel1;
        private TabControl DataTabs;
        private TabPage TabUrls;
        private TabPage TabImages;
        private GH_DigitScroller DelayScroller;
        private CheckBox LocalImageCheckBox;
        private ListView LocalImageList;
        private ImageList LargeImageList;
        private GroupBox SettingsGroup;
        private CheckBox RemoteImageCheckBox;
        private CheckBox RandomizeCheckBox;
        private ToolTip Tooltip;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.RandomizeCheckBox = new CheckBox();
            this.RemoteImageCheckBox = new CheckBox();
            this.DelayScroller = new GH_DigitScroller();
            this.LocalImageCheckBox = new CheckBox();
            this.ButtonPanel = new Panel();
            this.btnOK = new Button();
            this.btnCancel = new Button();
            this.UrlsTextBox = new TextBox();
            this.tableLayoutPanel1 = new TableLayoutPanel();
            this.SettingsGroup = new GroupBox();
            this.DataTabs = new TabControl();
            this.TabUrls = new TabPage();
            this.TabImages = new TabPage();
            this.LocalImageList = new ListView();
            this.LargeImageList = new ImageList(this.components);
            this.Tooltip = new ToolTip(this.components);
            TableLayoutPanel settingsTable = new TableLayoutPanel();
            settingsTable.SuspendLayout();
            this.ButtonPanel.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            this.SettingsGroup.SuspendLayout();
            this.DataTabs.SuspendLayout();
            this.TabUrls.SuspendLayout();
            this.TabImages.SuspendLayout();
            this.SuspendLayout();
            // 
            // SettingsTable
            // 
            settingsTable.ColumnCount = 2;
            settingsTable.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 250F));
            settingsTable.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            settingsTable.Controls.Add(this.RandomizeCheckBox, 0, 3);
            settingsTable.Controls.Add(this.RemoteImageCheckBox, 0, 1);
            settingsTable.Controls.Add(this.DelayScroller, 0, 0);
            settingsTable.Controls.Add(this.LocalImageCheckBox, 0, 2);
            settingsTable.Dock = DockStyle.Fill;
            settingsTable.Location = new Point(5, 16);
            settingsTable.Name = "SettingsTable";
            settingsTable.RowCount = 5;
            settingsTable.RowStyles.Add(new RowStyle(SizeType.Absolute, 22F));
            settingsTable.RowStyles.Add(new RowStyle(SizeType.Absolute, 22F));
            settingsTable.RowStyles.Add(new RowStyle(SizeType.Absolute, 22F));
            settingsTable.RowStyles.Add(new RowStyle(SizeType.Absolute, 22F));
            settingsTable.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            settingsTable.Size = new Size(657, 95);
            settingsTable.TabIndex = 0;
            // 
            // RandomizeCheckBox
            // 
            this.RandomizeCheckBox.Dock = DockStyle.Fill;
            this.RandomizeCheckBox.Location = new Point(0, 66);
            this.RandomizeCheckBox.Margin = new Padding(0);
            this.RandomizeCheckBox.Name = "RandomizeCheckBox";
            this.RandomizeCheckBox.Size = new Size(250, 22);
            this.RandomizeCheckBox.TabIndex = 4;
            this.RandomizeCheckBox.Text = "随机顺序";
            this.Tooltip.SetToolTip(this.RandomizeCheckBox, "若勾选，图像顺序将被随机化。");
            this.RandomizeCheckBox.UseVisualStyleBackColor = true;
            // 
            // RemoteImageCheckBox
            // 
            this.RemoteImageCheckBox.Dock = DockStyle.Fill;
            this.RemoteImageCheckBox.Location = new Point(0, 22);
            this.RemoteImageCheckBox.Margin = new Padding(0);
            this.RemoteImageCheckBox.Name = "RemoteImageCheckBox";
            this.RemoteImageCheckBox.Size = new Size(250, 22);
            this.RemoteImageCheckBox.TabIndex = 3;
            this.RemoteImageCheckBox.Text = "使用外部图像";
            this.Tooltip.SetToolTip(this.RemoteImageCheckBox, "若勾选，则会显示已下载的图像。");
            this.RemoteImageCheckBox.UseVisualStyleBackColor = true;
            // 
            // DelayScroller
            // 
            this.DelayScroller.AllowRadixDrag = true;
            this.DelayScroller.AllowTextInput = true;
            this.DelayScroller.DecimalPlaces = 0;
            this.DelayScroller.Digits = 4;
            this.DelayScroller.Dock = DockStyle.Fill;
            this.DelayScroller.Location = new Point(0, 0);
            this.DelayScroller.Margin = new Padding(0);
            this.DelayScroller.MaximumValue = new decimal(new int[] { 1000, 0, 0, 0 });
            this.DelayScroller.MinimumValue = new decimal(new int[] { 1, 0, 0, 0 });
            this.DelayScroller.Name = "DelayScroller";
            this.DelayScroller.Prefix = "循环延迟";
            this.DelayScroller.Radix = -1;
            this.DelayScroller.Size = new Size(250, 22);
            this.DelayScroller.Suffix = "秒";
            this.DelayScroller.TabIndex = 1;
            this.Tooltip.SetToolTip(this.DelayScroller, "图片查询间的秒数。");
            this.DelayScroller.Value = new decimal(new int[] { 20, 0, 0, 0 });
            // 
            // LocalImageCheckBox
            // 
            this.LocalImageCheckBox.Dock = DockStyle.Fill;
            this.LocalImageCheckBox.Location = new Point(0, 44);
            this.LocalImageCheckBox.Margin = new Padding(0);
            this.LocalImageCheckBox.Name = "LocalImageCheckBox";
            this.LocalImageCheckBox.Size = new Size(250, 22);
            this.LocalImageCheckBox.TabIndex = 2;
            this.LocalImageCheckBox.Text = "使用本地图像";
            this.Tooltip.SetToolTip(this.LocalImageCheckBox, "若勾选，则会显示已嵌入的图像。");
            this.LocalImageCheckBox.UseVisualStyleBackColor = true;
            // 
            // ButtonPanel
            // 
            this.ButtonPanel.Controls.Add(this.btnOK);
            this.ButtonPanel.Controls.Add(this.btnCancel);
            this.ButtonPanel.Dock = DockStyle.Bottom;
            this.ButtonPanel.Location = new Point(3, 525);
            this.ButtonPanel.Name = "ButtonPanel";
            this.ButtonPanel.Padding = new Padding(0, 8, 0, 0);
            this.ButtonPanel.Size = new Size(671, 32);
            this.ButtonPanel.TabIndex = 0;
            // 
            // btnOK
            // 
            this.btnOK.DialogResult = DialogResult.OK;
            this.btnOK.Dock = DockStyle.Right;
            this.btnOK.Location = new Point(511, 8);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new Size(80, 24);
            this.btnOK.TabIndex = 1;
            this.btnOK.Text = "确定";
            this.btnOK.UseVisualStyleBackColor = true;
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.btnCancel.Dock = DockStyle.Right;
            this.btnCancel.Location = new Point(591, 8);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new Size(80, 24);
            this.btnCancel.TabIndex = 0;
            this.btnCancel.Text = "取消";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // UrlsTextBox
            // 
            this.UrlsTextBox.AcceptsReturn = true;
            this.UrlsTextBox.AllowDrop = true;
            this.UrlsTextBox.Dock = DockStyle.Fill;
            this.UrlsTextBox.Location = new Point(3, 3);
            this.UrlsTextBox.Multiline = true;
            this.UrlsTextBox.Name = "UrlsTextBox";
            this.UrlsTextBox.ScrollBars = ScrollBars.Vertical;
            this.UrlsTextBox.Size = new Size(657, 360);
            this.UrlsTextBox.TabIndex = 1;
            this.Tooltip.SetToolTip(this.UrlsTextBox, "输入一组图片网址(每行一个)");
            this.UrlsTextBox.WordWrap = false;
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 1;
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel1.Controls.Add(this.SettingsGroup, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.DataTabs, 0, 2);
            this.tableLayoutPanel1.Dock = DockStyle.Fill;
            this.tableLayoutPanel1.Location = new Point(3, 3);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 3;
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 120F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 10F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel1.Size = new Size(671, 522);
            this.tableLayoutPanel1.TabIndex = 2;
            // 
            // SettingsGroup
            // 
            this.SettingsGroup.Controls.Add(settingsTable);
            this.SettingsGroup.Dock = DockStyle.Fill;
            this.SettingsGroup.Location = new Point(3, 3);
            this.SettingsGroup.Name = "SettingsGroup";
            this.SettingsGroup.Padding = new Padding(5, 3, 3, 3);
            this.SettingsGroup.Size = new Size(665, 114);
            this.SettingsGroup.TabIndex = 2;
            this.SettingsGroup.TabStop = false;
            this.SettingsGroup.Text = "设置";
            // 
            // DataTabs
            // 
            this.DataTabs.Controls.Add(this.TabUrls);
            this.DataTabs.Controls.Add(this.TabImages);
            this.DataTabs.Dock = DockStyle.Fill;
            this.DataTabs.Location = new Point(0, 130);
            this.DataTabs.Margin = new Padding(0);
            this.DataTabs.Name = "DataTabs";
            this.DataTabs.SelectedIndex = 0;
            this.DataTabs.Size = new Size(671, 392);
            this.DataTabs.TabIndex = 0;
            // 
            // TabUrls
            // 
            this.TabUrls.Controls.Add(this.UrlsTextBox);
            this.TabUrls.Location = new Point(4, 22);
            this.TabUrls.Name = "TabUrls";
            this.TabUrls.Padding = new Padding(3);
            this.TabUrls.Size = new Size(663, 366);
            this.TabUrls.TabIndex = 0;
            this.TabUrls.Text = "外部图像网址";
            this.TabUrls.UseVisualStyleBackColor = true;
            // 
            // TabImages
            // 
            this.TabImages.Controls.Add(this.LocalImageList);
            this.TabImages.Location = new Point(4, 22);
            this.TabImages.Name = "TabImages";
            this.TabImages.Padding = new Padding(3);
            this.TabImages.Size = new Size(663, 366);
            this.TabImages.TabIndex = 1;
            this.TabImages.Text = "本地图像数据";
            this.TabImages.UseVisualStyleBackColor = true;
            // 
            // LocalImageList
            // 
            this.LocalImageList.AllowDrop = true;
            this.LocalImageList.Dock = DockStyle.Fill;
            this.LocalImageList.LargeImageList = this.LargeImageList;
            this.LocalImageList.Location = new Point(3, 3);
            this.LocalImageList.Name = "LocalImageList";
            this.LocalImageList.Size = new Size(657, 360);
            this.LocalImageList.TabIndex = 0;
            this.Tooltip.SetToolTip(this.LocalImageList, "从电脑中拖放任何图像到此区域中以嵌入它们。");
            this.LocalImageList.UseCompatibleStateImageBehavior = false;
            this.LocalImageList.DragDrop += new DragEventHandler(this.LocalImageList_DragDrop);
            this.LocalImageList.DragEnter += new DragEventHandler(this.LocalImageList_DragEnter);
            this.LocalImageList.KeyDown += new KeyEventHandler(this.LocalImageList_KeyDown);
            // 
            // LargeImageList
            // 
            this.LargeImageList.ColorDepth = ColorDepth.Depth24Bit;
            this.LargeImageList.ImageSize = new Size(48, 48);
            this.LargeImageList.TransparentColor = Color.Transparent;
            // 
            // ImageGalleryEditor
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(677, 560);
            this.Controls.Add(this.tableLayoutPanel1);
            this.Controls.Add(this.ButtonPanel);
            this.FormBorderStyle = FormBorderStyle.SizableToolWindow;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new Size(500, 300);
            this.Name = "ImageGalleryEditor";
            this.Padding = new Padding(3);
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.SizeGripStyle = SizeGripStyle.Hide;
            this.StartPosition = FormStartPosition.Manual;
            this.Text = "图像画廊编辑器";
            this.Load += new System.EventHandler(this.ImageGalleryEditor_Load);
            settingsTable.ResumeLayout(false);
            this.ButtonPanel.ResumeLayout(false);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.SettingsGroup.ResumeLayout(false);
            this.DataTabs.ResumeLayout(false);
            this.TabUrls.ResumeLayout(false);
            this.TabUrls.PerformLayout();
            this.TabImages.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
