/*
 * Draws an ImageGallery object on the Grasshopper canvas as a stack of three offset frames, with
 * the owner's current image in the front one. Layout sizes the stack from the owner's Image,
 * Render paints it back to front on the objects channel only, and a left double-click opens the
 * owner's editor. The attributes have no input or output grips, and creating them starts the
 * owner's timer and moves it to its next image.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Grasshopper.Kernel;
using Grasshopper.GUI;
using Grasshopper.GUI.Canvas;

namespace OtherComponents
{
    public class ImageGalleryAttributes : GH_Attributes<ImageGallery>
    {
        private const int BorderWidth = 6;
        private const int OverlapOffset = 4;

        public ImageGalleryAttributes(ImageGallery owner)
          : base(owner)
        {
            // These two owner calls run each time the owner builds these attributes, before the
            // first Layout reads Owner.Image.
            owner.StartTimer();
            owner.NextImage();
        }

        public override bool HasInputGrip{get { return false; }}
        public override bool HasOutputGrip{get { return false; }}

        private Rectangle ImageBounds{ get; set;}
        private Rectangle Page0{ get; set; }
        private Rectangle Page1{ get; set; }
        private Rectangle Page2{ get; set; }

        protected override void Layout()
        {
            // Without an image a 150 by 100 placeholder size is used. Example with that size and
            // the pivot at (0,0): ImageBounds is (6,6,150,100), Page0 grows by the border to
            // (0,0,162,112), Page1 and Page2 shift by 4 each to start at (4,4) and (8,8), and
            // Bounds becomes (0,0,170,120).
            Size size = new Size(150, 100);
            Bitmap img = Owner.Image;
            if (img != null) { size = new Size(img.Width, img.Height); }

            Rectangle pageBounds = new Rectangle(Convert.ToInt32(Pivot.X) + BorderWidth, Convert.ToInt32(Pivot.Y) + BorderWidth, size.Width, size.Height);
            ImageBounds = pageBounds;
            pageBounds.Inflate(BorderWidth, BorderWidth);
            Page0 = pageBounds;
            pageBounds.Offset(OverlapOffset, OverlapOffset);
            Page1 = pageBounds;
            pageBounds.Offset(OverlapOffset, OverlapOffset);
            Page2 = pageBounds;

            Bounds = RectangleF.Union(Page0, Page2);
        }

        public override GH_ObjectResponse RespondToMouseDoubleClick(GH_Canvas sender, GH_CanvasMouseEvent e)
        {
            if (e.Button == MouseButtons.Left)
            {
                Owner.ShowEditor();
                return GH_ObjectResponse.Handled;
            }
            return base.RespondToMouseDoubleClick(sender, e);
        }

        protected override void Render(GH_Canvas canvas, Graphics graphics, GH_CanvasChannel channel)
        {
            if (channel == GH_CanvasChannel.Objects)
            {
                Brush brush_back = null;
                    
                if (Selected) { brush_back = new SolidBrush(GH_Skin.palette_normal_selected.Fill); }
                else          { brush_back = new SolidBrush(GH_Skin.palette_normal_standard.Fill); }

                Pen brush_edge = null;
                if (Selected) { brush_edge = new Pen(GH_Skin.palette_normal_selected.Edge); }
                else          { brush_edge = new Pen(GH_Skin.palette_normal_standard.Edge); }

                // The back page is painted first so each later page covers part of the one behind
                // it, leaving Page0 on top under the image.
                graphics.FillRectangle(brush_back, Page2);
                graphics.DrawRectangle(brush_edge, Page2);

                graphics.FillRectangle(brush_back, Page1);
                graphics.DrawRectangle(brush_edge, Page1);

                graphics.FillRectangle(brush_back, Page0);
                graphics.DrawRectangle(brush_edge, Page0);

                Bitmap img = Owner.Image;
                if (img == null)
                {
                    graphics.FillRectangle(Brushes.White, ImageBounds);
                    graphics.DrawRectangle(brush_edge, ImageBounds);
                }
                else
                {
                    // The previous interpolation mode is restored after drawing so the bicubic
                    // setting does not carry over to whatever the canvas draws next.
                    InterpolationMode interp = graphics.InterpolationMode;
                    graphics.InterpolationMode = InterpolationMode.HighQualityBicubic;
                    graphics.DrawImage(img, ImageBounds);
                    graphics.DrawRectangle(brush_edge, ImageBounds);
                    graphics.InterpolationMode = interp;
                }

                brush_edge.Dispose();
                brush_back.Dispose();

            }
        }
    }
}
