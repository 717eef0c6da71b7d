/*
 * A canvas object that cycles through a set of stored bitmaps and image URLs. A one-shot timer
 * fires after CycleDelay seconds and TimerTick calls NextImage. NextImage picks a local or remote
 * source and loads it on a background thread. The loader hands the bitmap to the UI thread through
 * Invoke on AssignImage. AssignImage clones it into m_image, re-arms the timer and redraws, so
 * each shown image schedules the next. ShowEditor edits the lists and settings in a modal dialog,
 * with the timer held off while it is open. Write and Read persist those same settings and items.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Threading;
using System.Collections.Generic;
using System.Text;
using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;
using Grasshopper.GUI;
using Grasshopper.GUI.Canvas;
using Grasshopper.Kernel.Data;
using GH_IO.Serialization;
using Rhino;
using Grasshopper.Kernel.Special;
using System.Security.Cryptography;
using Rhino.Commands;
using Rhino.DocObjects;
using Rhino.Geometry;
using Rhino.DocObjects.Custom;
using Rhino.Render;
using System.IO;
using CurveComponents;

namespace OtherComponents
{
    public class ImageGallery : GH_DocumentObject
    {
        /// <summary>
        /// The bitmap currently displayed. It is a clone owned by this object and disposed when
        /// replaced.
        /// </summary>
        Bitmap m_image;
        /// <summary>
        /// One-shot timer: it is stopped on every tick and re-created by StartTimer.
        /// </summary>
        System.Windows.Forms.Timer m_timer;
        bool m_randomize;
        /// <summary>
        /// Non-null while the editor dialog is open; StartTimer refuses to run during that time.
        /// </summary>
        ImageGalleryEditor m_editor;
        /// <summary>
        /// Delay between images in seconds.
        /// </summary>
        int m_delay = 30;
        bool m_useLocalImages = true;
        bool m_useRemoteImages = true;
        /// <summary>
        /// Cursors into the order lists below. They stay -1 until CreateIndexLists sets them to 0.
        /// The loaders increment them before reading and wrap them back to 0 at the end.
        /// </summary>
        int m_idxUrl = -1;
        int m_idxImg = -1;
        /// <summary>
        /// Orders in which URLs and local images are visited: either identity order or a random
        /// permutation.
        /// </summary>
        List<int> m_urlIndex = new List<int>();
        List<int> m_imgIndex = new List<int>();

        List<string> m_url = new List<string>();
        List<Bitmap> m_img = new List<Bitmap>();

        public ImageGallery()
          : base("图像画廊", "Gallery", "显示一序列图像", "Display", "Graphs")
        {
        }

        public override void CreateAttributes()
        {
            m_attributes = new ImageGalleryAttributes(this);
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{54AB3F01-A769-4742-A7BF-CEC48A1ACB6F}"); }
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.secondary | GH_Exposure.obscure; }
        }

        protected override Bitmap Icon
        {
            get
            {
                return (CurveComponents.Properties.Resources.ImageGallery_24x24);
            }
        }

        /// <summary>
        /// Falls back to the first stored image before anything has been assigned. Returns null
        /// when the gallery is empty.
        /// </summary>
        public Bitmap Image
        {
            get
            {
                Bitmap image = m_image;

                if (image == null && m_img.Count > 0)
                {
                    image = m_img[0];
                }

                return image;
            }
        }

        public bool UseLocalImages
        {
            get { return m_useLocalImages; }
            set { m_useLocalImages = value; }
        }

        public bool UseRemoteImages
        {
            get { return m_useRemoteImages; }
            set { m_useRemoteImages = value; }
        }

        public int CycleDelay
        {
            get { return m_delay; }
            // Clamped to at least one second.
            set { m_delay = Math.Max(value, 1); }
        }

        public bool Randomize
        {
            get { return m_randomize; }
            set { m_randomize = value; }
        }

        public void StopTimer()
        {
            if (m_timer != null)
            {
                m_timer.Stop();
                // The handler is unhooked before disposal so the old timer can't call TimerTick
                // again.
                m_timer.Tick -= TimerTick;
                m_timer.Dispose();
                m_timer = null;
            }
        }

        public void StartTimer()
        {
            // Restarting resets the countdown. No timer is created while the editor is open.
            // Example: a delay of 30 gives an interval of 30000 ms.
            StopTimer();

            if (m_editor != null)
            { return; }

            m_timer = new System.Windows.Forms.Timer();
            m_timer.Interval = (1000 * CycleDelay);
            m_timer.Tick += new EventHandler(TimerTick);
            m_timer.Start();
        }

        private void TimerTick(object sender, EventArgs e)
        {
            // Stopping first makes the timer one-shot; the next one is armed by AssignImage. If
            // the object is no longer in a document, cycling ends here.
            StopTimer();

            if (OnPingDocument() == null)
            { return; }

            NextImage();
        }

        /// <summary>
        /// Disposes the shown image and every stored bitmap, nulling each slot. The lists keep
        /// their length; Read clears them afterwards.
        /// </summary>
        internal void DisposeAllResources()
        {
            StopTimer();

            if (m_image != null)
            {
                m_image.Dispose();
                m_image = null;
            }

            for (int i = 0; i < m_img.Count; i++)
            {
                m_img[i].Dispose();
                m_img[i] = null;
            }
        }

        /// <summary>
        /// Gives each index a random key. When Randomize is on, Array.Sort on the keys shuffles the
        /// indices along with them. Example: keys [9, 2, 5] for indices [0, 1, 2] give the order
        /// [1, 2, 0].
        /// </summary>
        internal void CreateIndexLists()
        {
            Random rnd = new Random();
            int[] idxUrl = new int[m_url.Count];
            int[] urlUrl = new int[m_url.Count];

            for (int i = 0; i < m_url.Count; i++)
            {
                idxUrl[i] = i;
                urlUrl[i] = rnd.Next();
            }

            int[] idxImg = new int[m_img.Count];
            int[] rndImg = new int[m_img.Count];

            for (int i = 0; i < m_img.Count; i++)
            {
                idxImg[i] = i;
                rndImg[i] = rnd.Next();
            }

            if (Randomize)
            {
                Array.Sort(urlUrl, idxUrl);
                Array.Sort(rndImg, idxImg);
            }

            m_urlIndex = new List<int>(idxUrl);
            m_imgIndex = new List<int>(idxImg);

            m_idxImg = 0;
            m_idxUrl = 0;
        }

        /// <summary>
        /// Delegate shape used to pass AssignImage through Control.Invoke.
        /// </summary>
        internal delegate void ImageUpdate(Bitmap image);
        private void AssignImage(Bitmap image)
        {
            // The timer is re-armed before any early return, so cycling continues even when no
            // image arrived or the document is gone.
            StartTimer();

            if (image == null)
            { return; }

            if (m_image != null)
            {
                m_image.Dispose();
                m_image = null;
            }

            GH_Document doc = OnPingDocument();

            if (doc == null)
            { return; }

            // A copy is stored so that m_image can be disposed independently of the stored bitmaps
            // or the downloaded one.
            m_image = (Bitmap)image.Clone();

            // Layout is expired so the attributes re-measure for the new image size, then the
            // canvas is redrawn.
            Attributes.ExpireLayout();
            Instances.InvalidateCanvas();
        }

        public void NextImage()
        {
            Thread task = null;

            // The order lists are rebuilt whenever either source's item count no longer matches
            // its list.
            if (m_imgIndex.Count != m_img.Count || m_urlIndex.Count != m_url.Count)
            {
                CreateIndexLists();
            }

            if (UseLocalImages == false && UseRemoteImages == false)
            {
                // nothing allowed
                return;
            }
            else if (UseLocalImages == true && UseRemoteImages == false)
            {
                // only local
                if (m_img.Count == 0)
                {
                    // no local images
                    return;
                }

                task = new Thread(NextLocalImage);
            }
            else if (UseLocalImages == false && UseRemoteImages == true)
            {
                // only remote
                if (m_url.Count == 0)
                {
                    // no remote images
                    return;
                }

                task = new Thread(NextRemoteImage);
            }
            else
            {
                // local and remote
                if (m_url.Count == 0 && m_img.Count > 0)
                {
                    task = new Thread(NextLocalImage);
                }
                else if (m_url.Count > 0 && m_img.Count == 0)
                {
                    task = new Thread(NextRemoteImage);
                }
                else
                {
                    // When both sources are enabled and non-empty, each advance picks one at
                    // random with equal odds.
                    Random rnd = new Random();
                    if (rnd.NextDouble() < 0.5)
                    {
                        task = new Thread(NextLocalImage);
                    }
                    else
                    {
                        task = new Thread(NextRemoteImage);
                    }
                }
            }

            if (task == null)
            { return; }

            // The worker thread is started and not awaited. Its result reaches the display only
            // through Invoke.
            task.Priority = ThreadPriority.BelowNormal;
            task.Start();
        }

        private void NextLocalImage()
        {
            try
            {
                if (m_img.Count == 0)
                {
                    return;
                }

                m_idxImg++;
                if (m_idxImg < 0) { m_idxImg = 0; }
                if (m_idxImg >= m_imgIndex.Count) { m_idxImg = 0; }
                int imgidx = m_imgIndex[m_idxImg];
                // Guards against a stale order list that points past the end of the stored images.
                if (imgidx >= m_img.Count)
                { return; }

                Bitmap bmp = m_img[imgidx];
                if (bmp == null)
                {
                    return;
                }

                System.Windows.Forms.Form editor = Grasshopper.Instances.DocumentEditor;
                if (editor != null)
                {
                    ImageUpdate update = AssignImage;
                    // Invoke blocks this worker until AssignImage has run on the UI thread.
                    editor.Invoke(update, new object[] { bmp });
                }

            }
            catch { }
        }

        private void NextRemoteImage()
        {
            try
            {

                if (m_url.Count == 0)
                {
                    return;
                }

                m_idxUrl++;
                if (m_idxUrl < 0) { m_idxUrl = 0; }
                if (m_idxUrl >= m_urlIndex.Count) { m_idxUrl = 0; }

                Uri uri = new Uri(m_url[m_urlIndex[m_idxUrl]]);

                Bitmap bmp = null;
                try
                {
                    // With internet access disabled, the thrown message ends up as the error
                    // image.
                    if (RhinoApp.IsInternetAccessAllowed == false)
                    { throw new Exception("网络访问已禁用"); }


                    System.Net.WebClient wc = new System.Net.WebClient();
                    byte[] bytes = wc.DownloadData(uri);

                    System.IO.Stream stream = new System.IO.MemoryStream(bytes);

                    bmp = new Bitmap(stream);
                    stream.Close();

                }
                catch (Exception e)
                {
                    // Download and decode failures become an image of the error text, so the
                    // gallery shows the problem instead of a blank.
                    bmp = ErrorBitmap(e.Message);
                }

                if (bmp != null)
                {
                    Form editor = Grasshopper.Instances.DocumentEditor;
                    if (editor != null)
                    {
                        ImageUpdate update = AssignImage;
                        editor.Invoke(update, new object[] { bmp });
                    }
                }

            }
            catch { }
        }

        /// <summary>
        /// Renders the message centred on a control-coloured bitmap, sized to the text plus 10
        /// pixels on each side, with a shadow around the border.
        /// </summary>
        static Bitmap ErrorBitmap(string error)
        {
            Size size = GH_FontServer.MeasureString(error, Control.DefaultFont);
            Rectangle bounds = new Rectangle(0, 0, size.Width + 20, size.Height + 20);
            StringFormat format = new StringFormat();
            format.Alignment = StringAlignment.Center;
            format.LineAlignment = StringAlignment.Center;
            format.Trimming = StringTrimming.EllipsisCharacter;

            Bitmap bitmap = new Bitmap(bounds.Width, bounds.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
            Graphics gfx = Graphics.FromImage(bitmap);
            gfx.Clear(SystemColors.Control);
            gfx.DrawString(error, Control.DefaultFont, Brushes.DarkRed, bounds, format);

            GH_GraphicsUtil.ShadowRectangle(gfx, bounds, 5, 50);

            format.Dispose();
            return bitmap;
        }

        public void ShowEditor()
        {
            // Only one editor may be open at a time.
            if (m_editor != null && m_editor.IsDisposed == false)
            { return; }

            StopTimer();

            m_editor = new ImageGalleryEditor();

            m_editor.SetUrls(m_url.ToArray());
            m_editor.SetImages(m_img.ToArray());

            m_editor.CycleDelay = CycleDelay;
            m_editor.RandomizeOrder = Randomize;
            m_editor.UseLocalImages = UseLocalImages;
            m_editor.UseRemoteImages = UseRemoteImages;

            GH_WindowsFormUtil.CenterFormOnCursor(m_editor, true);
            if (m_editor.ShowDialog(Instances.DocumentEditor) == DialogResult.OK)
            {
                // The undo record is taken before the lists and settings are replaced, so undo
                // restores the previous gallery.
                RecordUndoEvent("图像画廊更改");

                m_url.Clear();
                m_url.AddRange(m_editor.GetUrls());

                m_img.Clear();
                m_img.AddRange(m_editor.GetImages());

                CycleDelay = m_editor.CycleDelay;
                Randomize = m_editor.RandomizeOrder;
                UseLocalImages = m_editor.UseLocalImages;
                UseRemoteImages = m_editor.UseRemoteImages;

                // The new contents get fresh order lists, and both cursors reset.
                CreateIndexLists();
            }

            m_editor.Hide();
            m_editor.Dispose();
            m_editor = null;

            // Runs whether or not the dialog was accepted: it re-arms the timer and shows the next
            // image immediately.
            StartTimer();
            NextImage();
        }

        public override bool Write(GH_IWriter writer)
        {
            writer.SetInt32("CycleDelay", m_delay);
            writer.SetBoolean("Randomize", m_randomize);

            writer.SetBoolean("UseLocalImages", m_useLocalImages);
            writer.SetBoolean("UseRemoteImages", m_useRemoteImages);

            // Each list is written as a count followed by indexed items; Read expects exactly
            // these keys.
            writer.SetInt32("RemoteCount", m_url.Count);
            for (int i = 0; i < m_url.Count; i++)
            {
                writer.SetString("RemoteUrl", i, m_url[i]);
            }

            writer.SetInt32("LocalCount", m_img.Count);
            for (int i = 0; i < m_img.Count; i++)
            {
                writer.SetDrawingBitmap("LocalImage", i, m_img[i]);
            }

            return base.Write(writer);
        }

        public override bool Read(GH_IReader reader)
        {
            DisposeAllResources();

            // Defaults are reset first because TryGet leaves a value untouched when its key is
            // missing.
            m_delay = 30;
            m_randomize = false;
            m_useLocalImages = true;
            m_useRemoteImages = true;

            reader.TryGetInt32("CycleDelay", ref m_delay);
            reader.TryGetBoolean("Randomize", ref m_randomize);
            reader.TryGetBoolean("UseLocalImages", ref m_useLocalImages);
            reader.TryGetBoolean("UseRemoteImages", ref m_useRemoteImages);

            m_delay = Math.Max(m_delay, 1);

            m_url.Clear();
            m_img.Clear();

            // Cleared order lists no longer match any loaded items, so the next NextImage rebuilds
            // them.
            m_urlIndex.Clear();
            m_imgIndex.Clear();

            // Unlike the settings, the counts are read with GetInt32, not TryGet.
            int surl = reader.GetInt32("RemoteCount");
            for (int i = 0; i < surl ; i++)
            { m_url.Add(reader.GetString("RemoteUrl", i)); }


            int simg = reader.GetInt32("LocalCount");
            for (int i = 0; i < simg; i++)
            { m_img.Add(reader.GetDrawingBitmap("LocalImage", i)); }


            return base.Read(reader);
        }
    }
}
