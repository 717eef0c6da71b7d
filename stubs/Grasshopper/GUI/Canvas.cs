// Stand-in for the host SDK's canvas types: the editor surface and its mouse events. There is no
// canvas window here; these carry the values that attributes read and return.
using System.Drawing;
using System.Drawing.Text;
using System.Windows.Forms;

namespace Grasshopper.GUI.Canvas
{
    public enum GH_ObjectResponse { Ignore, Capture, Release, Handled, Properties }
    public enum GH_CanvasChannel { First, Groups, Wires, Objects, Overlay, Last }
    public enum GH_Palette { Normal, Hidden, Locked, Warning, Error, Black, White, Grey, Pink, Blue, Brown, Transparent }

    public partial class GH_Canvas : Control
    {
        public const int ZoomFadeLow = 5, ZoomFadeMedium = 10, ZoomFadeHigh = 20;
        public GH_Viewport Viewport { get; } = new GH_Viewport();
        public GH_Painter Painter { get; } = new GH_Painter();
        public Kernel.GH_Document Document { get; set; }
        /// <summary>
        /// This is empty here, unlike the host's canvas, which sets the text rendering hint of its
        /// graphics to suit the zoom.
        /// </summary>
        public void SetSmartTextRenderingHint() { }
        /// <summary>
        /// The delay is ignored and the control is invalidated at once, unlike the host, which
        /// schedules the redraw for after the given milliseconds.
        /// </summary>
        public void ScheduleRegen(int delay) => Invalidate();
    }

    public partial class GH_Viewport
    {
        public float Zoom { get; set; } = 1f;
        public PointF Tx(PointF p) => p;
    }

    /// <summary>Draws wires between parameters; nothing to draw on without a canvas.</summary>
    public partial class GH_Painter { }

    public static partial class GH_TextRenderingConstants
    {
        public static TextRenderingHint GH_CrispText => TextRenderingHint.ClearTypeGridFit;
        public static TextRenderingHint GH_SmoothText => TextRenderingHint.AntiAliasGridFit;
        public static StringFormat CenterCenter => new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center };
    }

    /// <summary>The colours of a capsule palette.</summary>
    public partial class GH_PaletteStyle
    {
        public GH_PaletteStyle(Color fill, Color edge, Color text) { Fill = fill; Edge = edge; Text = text; }
        public Color Fill { get; set; }
        public Color Edge { get; set; }
        public Color Text { get; set; }
    }

    public static partial class GH_Skin
    {
        public static GH_PaletteStyle palette_normal_standard = new GH_PaletteStyle(Color.FromArgb(200, 200, 200), Color.Black, Color.Black);
        public static GH_PaletteStyle palette_normal_selected = new GH_PaletteStyle(Color.FromArgb(190, 220, 120), Color.Black, Color.Black);
    }

    /// <summary>The rounded box an object is drawn as; it keeps its box, palette and grips.</summary>
    public partial class GH_Capsule : System.IDisposable
    {
        public RectangleF Box { get; set; }
        public GH_Palette Palette { get; set; }
        public int Radius { get; set; }
        public System.Collections.Generic.List<float> InputGrips { get; } = new System.Collections.Generic.List<float>();
        public System.Collections.Generic.List<float> OutputGrips { get; } = new System.Collections.Generic.List<float>();

        public static GH_Capsule CreateCapsule(RectangleF box, GH_Palette palette) => CreateCapsule(box, palette, 6, 0);
        /// <summary>
        /// The highlight argument is dropped, and Render below draws a plain rectangle that ignores
        /// Radius, unlike the host, which draws a rounded, shaded capsule.
        /// </summary>
        public static GH_Capsule CreateCapsule(RectangleF box, GH_Palette palette, int radius, int highlight) =>
            new GH_Capsule { Box = box, Palette = palette, Radius = radius };
        public void AddInputGrip(float y) => InputGrips.Add(y);
        public void AddOutputGrip(float y) => OutputGrips.Add(y);

        /// <summary>Fills the box in its palette's colour.</summary>
        public void Render(Graphics g, bool selected, bool locked, bool hidden)
        {
            var style = GH_CapsuleRenderEngine.GetImpliedStyle(Palette, selected, locked, hidden);
            using (var b = new SolidBrush(style.Fill)) g.FillRectangle(b, Box);
            using (var p = new Pen(style.Edge)) g.DrawRectangle(p, Box.X, Box.Y, Box.Width, Box.Height);
        }
        public void Dispose() { }
    }

    public static partial class GH_CapsuleRenderEngine
    {
        /// <summary>The palette an object's state implies: error, warning, hidden or normal.</summary>
        public static GH_Palette GetImpliedPalette(Kernel.IGH_ActiveObject obj)
        {
            if (obj == null) return GH_Palette.Normal;
            if (obj.Locked) return GH_Palette.Locked;
            switch (obj.RuntimeMessageLevel)
            {
                case Kernel.GH_RuntimeMessageLevel.Error: return GH_Palette.Error;
                case Kernel.GH_RuntimeMessageLevel.Warning: return GH_Palette.Warning;
            }
            return obj is Kernel.IGH_PreviewObject p && p.Hidden ? GH_Palette.Hidden : GH_Palette.Normal;
        }

        public static GH_PaletteStyle GetImpliedStyle(GH_Palette palette, bool selected, bool locked, bool hidden)
        {
            if (selected) return GH_Skin.palette_normal_selected;
            switch (locked ? GH_Palette.Locked : palette)
            {
                case GH_Palette.Error: return new GH_PaletteStyle(Color.FromArgb(200, 50, 50), Color.Black, Color.White);
                case GH_Palette.Warning: return new GH_PaletteStyle(Color.FromArgb(250, 160, 50), Color.Black, Color.Black);
                case GH_Palette.Locked: return new GH_PaletteStyle(Color.FromArgb(160, 160, 160), Color.Gray, Color.Gray);
                case GH_Palette.Black: return new GH_PaletteStyle(Color.Black, Color.Black, Color.White);
                case GH_Palette.White: return new GH_PaletteStyle(Color.White, Color.Black, Color.Black);
                case GH_Palette.Grey: return new GH_PaletteStyle(Color.Gray, Color.Black, Color.Black);
            }
            return GH_Skin.palette_normal_standard;
        }
    }
}

namespace Grasshopper.GUI
{
    public partial class GH_CanvasMouseEvent
    {
        public GH_CanvasMouseEvent(PointF canvasLocation, MouseButtons button) { CanvasLocation = canvasLocation; Button = button; }
        public PointF CanvasLocation { get; }
        public float CanvasX => CanvasLocation.X;
        public float CanvasY => CanvasLocation.Y;
        public MouseButtons Button { get; }
    }

    public partial class GH_TooltipDisplayEventArgs : System.EventArgs
    {
        public string Title { get; set; }
        public string Text { get; set; }
        public string Description { get; set; }
        public Image Diagram { get; set; }
        public Image Icon { get; set; }
    }

    public static partial class GH_GraphicsUtil
    {
        /// <summary>A linear blend of two integers, for t between t0 and t1 (clamped).</summary>
        public static double BlendInteger(double t0, double t1, int a, int b, double t)
        {
            if (t1 == t0) return a;
            var f = System.Math.Max(0, System.Math.Min(1, (t - t0) / (t1 - t0)));
            return a + (b - a) * f;
        }
        public static Color ScaleColour(Color c, double factor) =>
            Color.FromArgb(c.A, Clamp(c.R * factor), Clamp(c.G * factor), Clamp(c.B * factor));
        static int Clamp(double v) => (int)System.Math.Max(0, System.Math.Min(255, v));

        /// <summary>Shadows are decoration only; the stand-in draws none.</summary>
        public static void ShadowRectangle(Graphics g, Rectangle rec, int radius, int alpha) { }
        public static void ShadowVertical(Graphics g, float x, float y0, float y1, float radius, bool right, int alpha) { }

        public static void RenderCenteredText(Graphics g, string text, Font font, Color colour, PointF center)
        {
            var size = g.MeasureString(text, font);
            using (var b = new SolidBrush(colour)) g.DrawString(text, font, b, center.X - size.Width / 2, center.Y - size.Height / 2);
        }
    }

    public static partial class GH_WindowsFormUtil
    {
        /// <summary>
        /// limitToScreen is ignored, so the form can extend past the screen edge, unlike the host,
        /// which keeps it on screen when asked.
        /// </summary>
        public static void CenterFormOnCursor(Form form, bool limitToScreen)
        {
            form.StartPosition = FormStartPosition.Manual;
            form.Location = new Point(Cursor.Position.X - form.Width / 2, Cursor.Position.Y - form.Height / 2);
        }
    }

    public static partial class GH_WindowsControlUtil
    {
        public static void FixTextRenderingDefault(Control.ControlCollection controls) { }
    }
}

namespace Grasshopper.Kernel
{
    public static partial class GH_FontServer
    {
        public static Font Standard { get; } = new Font(FontFamily.GenericSansSerif, 8f);
        public static Font StandardAdjusted => Standard;
        public static Font Console { get; } = new Font(FontFamily.GenericMonospace, 8f);
        public static Font ConsoleAdjusted => Console;
        public static Font ConsoleSmall { get; } = new Font(FontFamily.GenericMonospace, 6f);
        public static Font ConsoleSmallAdjusted => ConsoleSmall;

        public static Size MeasureString(string text, Font font) => TextRenderer.MeasureText(text ?? string.Empty, font);
        public static int StringWidth(string text, Font font) => MeasureString(text, font).Width;
    }
}
