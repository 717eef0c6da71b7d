/*
 * Provides a dialog for editing an image gallery: callers push URLs, embedded bitmaps and settings
 * in through the setters before showing it and read them back afterwards, and each property reads
 * or writes its control directly, so no state is held outside the controls. Embedded images enter
 * by dragging image files onto the list, which loads each file, keeps the full bitmap on its list
 * item and shows a thumbnail; Delete or Backspace removes the selected items.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Grasshopper.GUI;
using Rhino;

namespace OtherComponents
{
    public partial class ImageGalleryEditor : Form
    {
        public ImageGalleryEditor()
        {
            InitializeComponent();
        }

        private void ImageGalleryEditor_Load(object sender, EventArgs e)
        {
            GH_WindowsControlUtil.FixTextRenderingDefault(this.Controls);
        }

        public void SetUrls(string[] urls)
        {
            UrlsTextBox.Lines = urls;
        }
        /// <summary>
        /// Returns the text box lines as they stand, one entry per line, blank lines included; any
        /// filtering is left to the caller.
        /// </summary>
        public string[] GetUrls()
        {
            return UrlsTextBox.Lines;
        }

        public void SetImages(Bitmap[] images)
        {
            // Items are appended after whatever the list already holds, each under the same fixed
            // label.
            foreach (Bitmap image in images)
            {
                AddImageToList(image, "内部"); 
            }
        }
        public Bitmap[] GetImages()
        {
            // Each Tag holds the full bitmap passed to AddImageToList, not its thumbnail, and the
            // array follows the list's order.
            Bitmap[] images = new Bitmap[LocalImageList.Items.Count];
            for (int i = 0; i < LocalImageList.Items.Count; i++)
            {
                images[i] = (Bitmap)LocalImageList.Items[i].Tag;
            }
            return images;
        }

        public bool UseRemoteImages
        {
            get { return RemoteImageCheckBox.Checked; }
            set { RemoteImageCheckBox.Checked = value; }
        }
        public bool UseLocalImages
        {
            get { return LocalImageCheckBox.Checked; }
            set { LocalImageCheckBox.Checked = value; }
        }
        public int CycleDelay
        {
            get { return Convert.ToInt32(DelayScroller.Value); }
            set { DelayScroller.Value = value; }
        }
        public bool RandomizeOrder
        {
            get { return RandomizeCheckBox.Checked; }
            set { RandomizeCheckBox.Checked = value; }
        }

        private void LocalImageList_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Delete || e.KeyCode == Keys.Back)
            {
                var items = LocalImageList.SelectedIndices;
                if (items == null) { return; }
                if (items.Count == 0) { return; }

                LocalImageList.SuspendLayout();
                // The selected indices are copied first because removing items changes the
                // selection collection. Removal then runs from the last copied index down: with
                // items 1 and 3 selected, item 3 goes before item 1, whereas removing 1 first
                // would shift the old item 3 to index 2.
                int[] indices = new int[items.Count];
                for (int i = 0; i < items.Count; i++) 
                { 
                    indices[i] = items[i]; 
                }

                for (int i = indices.Length - 1; i >= 0; i--)
                {
                    LocalImageList.Items.RemoveAt(indices[i]);
                }
                LocalImageList.ResumeLayout();
            }
        }
        private void LocalImageList_DragEnter(object sender, DragEventArgs e)
        {
            // All dragged paths, then the image-filtered ones, are echoed to the Rhino command
            // line; the drop is offered as a copy only if at least one path has an image
            // extension.
            var paths = ImageFilesFromDragDrop(e);

            string[] paths_full = (string[])e.Data.GetData(DataFormats.FileDrop);
            if (paths_full != null)
            {
                RhinoApp.WriteLine("拖进全部文件:");
                foreach (string ss in paths_full)
                {
                    RhinoApp.WriteLine("  " + ss);
                }
            }

            RhinoApp.WriteLine("拖进已过滤图像文件:");
            foreach (string ss in paths)
            {
                RhinoApp.WriteLine("  " + ss);
            }

            if (paths.Count > 0) { e.Effect = DragDropEffects.Copy; }
            else { e.Effect = DragDropEffects.None; }
        }
        private void LocalImageList_DragDrop(object sender, DragEventArgs e)
        {
            var paths = ImageFilesFromDragDrop(e);
            if (paths.Count > 0)
            {
                foreach (var path in paths)
                {
                    // A file that fails to load is skipped silently and the rest still load; the
                    // item label is the file name without its folder.
                    try { AddImageToList(new Bitmap(path), System.IO.Path.GetFileName(path)); }
                    catch (Exception) { }
                }
            }
        }

        private void AddImageToList(Bitmap image, string name)
        {
            try
            {
                // The thumbnail takes the image list's 48 by 48 size and the source is stretched
                // to fill it regardless of aspect ratio, then framed white inside black. If any
                // step throws, nothing is added to either list.
                Bitmap thumb = new Bitmap(LargeImageList.ImageSize.Width, LargeImageList.ImageSize.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                
                Graphics graphics = Graphics.FromImage(thumb);
                graphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic;

                graphics.DrawImage(image, 0, 0, thumb.Width, thumb.Height);
                graphics.DrawRectangle(Pens.White, 1, 1, thumb.Width - 3, thumb.Height - 3);
                graphics.DrawRectangle(Pens.Black, 0, 0, thumb.Width - 1, thumb.Height - 1);
                graphics.Dispose();

                ListViewItem item = new ListViewItem(name);
                item.Tag = image;
                // Set to the image count before the thumbnail is added, so it equals the index the
                // thumbnail receives.
                item.ImageIndex = LargeImageList.Images.Count;

                LargeImageList.Images.Add(thumb);
                LocalImageList.Items.Add(item);
            }
            catch (Exception)
            {
            }
        }

        private List<string> ImageFilesFromDragDrop(DragEventArgs e)
        {
            var list = new List<string>();
            // Extensions are compared ignoring case, so a .JPG file passes; other files are left
            // out, and an error while reading the drop data returns what was gathered so far.
            if (e.Data.GetDataPresent(DataFormats.FileDrop))
            {
                try
                {
                    string[] paths = (string[])e.Data.GetData(DataFormats.FileDrop);
                    foreach (string path in paths)
                    {
                        string extension = System.IO.Path.GetExtension(path);
                        if (extension.Equals(".bmp", StringComparison.OrdinalIgnoreCase) ||
                            extension.Equals(".gif", StringComparison.OrdinalIgnoreCase) ||
                            extension.Equals(".png", StringComparison.OrdinalIgnoreCase) ||
                            extension.Equals(".jpg", StringComparison.OrdinalIgnoreCase) ||
                            extension.Equals(".jpeg", StringComparison.OrdinalIgnoreCase))
                        {
                            list.Add(path);
                        }
                    }
                }
                catch (Exception)
                {
                }
            }
            return list;
        }
    }
}
