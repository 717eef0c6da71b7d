/*
 * Shows a 4x4 transform as a resizable grid of values on the Grasshopper canvas. TransformMatrix
 * is a list parameter: after collecting data it keeps the first non-null transform as
 * DisplayTransform, or the identity matrix if there is none, plus a decimal-place count that is
 * set from its context menu and saved with the document. TransformMatrixAttributes measures the
 * formatted values and splits the inner area into 16 cell rectangles cached in _cells. At draw
 * time it fills hatch backgrounds, writes the values and draws grid lines over those cells.
 * Changing the digit count expires the layout, so the columns are measured again before the next
 * draw.
 */
using Grasshopper;

using Grasshopper.Kernel;

using System;


using System.Drawing;

using System.Linq;

using GH_IO.Serialization;

using Rhino.Geometry;

using Grasshopper.Kernel.Data;

using Grasshopper.Kernel.Types;

using Grasshopper.GUI;

using Grasshopper.GUI.Canvas;

using Grasshopper.Kernel.Attributes;



namespace XformComponents

{
    /// <summary>
    /// Canvas attributes for TransformMatrix: the object is drawn as a resizable capsule whose
    /// inner area, 6 pixels in from each side, is split into a 4x4 grid of cells.
    /// </summary>
    public class TransformMatrixAttributes : GH_ResizableAttributes<TransformMatrix>

    {
        /// <summary>
        /// Cell rectangles indexed [row, column] in canvas coordinates; null until Layout runs, and
        /// rebuilt on every Layout so they follow moves, resizes and digit changes.
        /// </summary>
        System.Drawing.Rectangle[,] _cells;

        internal TransformMatrixAttributes(TransformMatrix owner)
         : base(owner)

        {
            Pivot = new PointF(0, 0);
            // Starts at 150 by 100, the same as MinimumSize.
            Bounds = new RectangleF(Pivot, new SizeF(150, 100));
        }
        protected override Size MinimumSize

        {
            get { return new Size(150, 100); }
        }
        protected override System.Windows.Forms.Padding SizingBorders

        {
            // The 6-pixel grab border matches the inset used by Layout and MatrixBounds, so the
            // resize handles sit outside the cells.
            get { return new System.Windows.Forms.Padding(6); }
        }
        protected override void Layout()

        {
            // Keeps the current size but rebuilds Bounds from the pivot, rounded to whole pixels,
            // so moving the object moves the grid with it.
            var pivot = Pivot;
            var bounds  = new RectangleF( pivot, Bounds.Size);
            Bounds = GH_Convert.ToRectangle(bounds);
            // From here on, bounds is the inner matrix area, the same rectangle as MatrixBounds.
            bounds.Inflate(-6, -6);
            
            // Column widths are measured from the first item of the collected data; the identity
            // matrix stands in when there is no item.
            var data = ((GH_Structure<GH_Transform>)Owner.VolatileData).get_FirstItem(true);
            Transform transform = Transform.Identity;
            if (data != null)

            {
                transform = data.Value;
            }
            var font = GH_FontServer.ConsoleSmall;
            // Format string with Digits zeros after the point: Digits 3 gives "0.000", so 1 prints
            // as "1.000". RenderMatrixContent builds the same format.
            var dblLayout="0."+new string('0',Owner.Digits) ;
            // Minimum pixel width for each column (zw for column 0, oz for 1, tz for 2, tw for 3),
            // raised below to the widest formatted value in that column.
            int zw = 25, oz = 25, tz = 25, tw = 25;
            zw = Math.Max(zw, GH_FontServer.StringWidth(transform.M00.ToString(dblLayout), font));
            zw = Math.Max(zw, GH_FontServer.StringWidth(transform.M10.ToString(dblLayout), font));
            zw = Math.Max(zw, GH_FontServer.StringWidth(transform.M20.ToString(dblLayout), font));
            zw = Math.Max(zw, GH_FontServer.StringWidth(transform.M30.ToString(dblLayout), font));
            oz = Math.Max(oz, GH_FontServer.StringWidth(transform.M01.ToString(dblLayout), font));
            oz = Math.Max(oz, GH_FontServer.StringWidth(transform.M11.ToString(dblLayout), font));
            oz = Math.Max(oz, GH_FontServer.StringWidth(transform.M21.ToString(dblLayout), font));
            oz = Math.Max(oz, GH_FontServer.StringWidth(transform.M31.ToString(dblLayout), font));
            tz = Math.Max(tz, GH_FontServer.StringWidth(transform.M02.ToString(dblLayout), font));
            tz = Math.Max(tz, GH_FontServer.StringWidth(transform.M12.ToString(dblLayout), font));
            tz = Math.Max(tz, GH_FontServer.StringWidth(transform.M22.ToString(dblLayout), font));
            tz = Math.Max(tz, GH_FontServer.StringWidth(transform.M32.ToString(dblLayout), font));
            tw = Math.Max(tw, GH_FontServer.StringWidth(transform.M03.ToString(dblLayout), font));
            tw = Math.Max(tw, GH_FontServer.StringWidth(transform.M13.ToString(dblLayout), font));
            tw = Math.Max(tw, GH_FontServer.StringWidth(transform.M23.ToString(dblLayout), font));
            tw = Math.Max(tw, GH_FontServer.StringWidth(transform.M33.ToString(dblLayout), font));
            // Each column gets a share of the inner width in proportion to its measured width.
            // With widths 25, 25, 25 and 50, tot is 125; on an inner width of 138 the first three
            // columns get 27.6 each and the last gets the remaining 55.2.
            double tot = zw + oz + tz + tw;
            var dx1 = bounds.Width * (zw / tot);
            var dx2 = bounds.Width * (oz / tot);
            var dx3 = bounds.Width * (tz / tot) ;
            // Inner edges are floored and the far right and bottom edges are rounded up, and
            // neighbouring cells share the same edge value, so the 16 cells tile the area without
            // gaps. Continuing the example with bounds.X = 6, the edges are x0 6, x1 33, x2 61, x3
            // 88 and x4 144.
            var x0 =Convert.ToInt32( Math.Floor(bounds.X));
            var x1 = Convert.ToInt32(Math.Floor(bounds.X + dx1));
            var x2 = Convert.ToInt32(Math.Floor(bounds.X + dx1 + dx2));
            var x3 = Convert.ToInt32(Math.Floor(bounds.X + dx1 + dx2 + dx3));
            var x4 = Convert.ToInt32(Math.Ceiling(bounds.Right));
            var y0 = Convert.ToInt32(Math.Floor(bounds.Y));
            // Rows are not measured; the height is split into four equal bands.
            var y1 = Convert.ToInt32(Math.Floor(bounds.Y + 0.25 * bounds.Height));
            var y2 = Convert.ToInt32(Math.Floor(bounds.Y + 0.50 * bounds.Height));
            var y3 = Convert.ToInt32(Math.Floor(bounds.Y + 0.75 * bounds.Height));
            var y4 = Convert.ToInt32(Math.Ceiling(bounds.Bottom));
            _cells = new Rectangle[4, 4];
            _cells[0, 0] = Rectangle.FromLTRB(x0, y0, x1, y1);
            _cells[0, 1] = Rectangle.FromLTRB(x1, y0, x2, y1);
            _cells[0, 2] = Rectangle.FromLTRB(x2, y0, x3, y1);
            _cells[0, 3] = Rectangle.FromLTRB(x3, y0, x4, y1);
            _cells[1, 0] = Rectangle.FromLTRB(x0, y1, x1, y2);
            _cells[1, 1] = Rectangle.FromLTRB(x1, y1, x2, y2);
            _cells[1, 2] = Rectangle.FromLTRB(x2, y1, x3, y2);
            _cells[1, 3] = Rectangle.FromLTRB(x3, y1, x4, y2);
            _cells[2, 0] = Rectangle.FromLTRB(x0, y2, x1, y3);
            _cells[2, 1] = Rectangle.FromLTRB(x1, y2, x2, y3);
            _cells[2, 2] = Rectangle.FromLTRB(x2, y2, x3, y3);
            _cells[2, 3] = Rectangle.FromLTRB(x3, y2, x4, y3);
            _cells[3, 0] = Rectangle.FromLTRB(x0, y3, x1, y4);
            _cells[3, 1] = Rectangle.FromLTRB(x1, y3, x2, y4);
            _cells[3, 2] = Rectangle.FromLTRB(x2, y3, x3, y4);
            _cells[3, 3] = Rectangle.FromLTRB(x3, y3, x4, y4);
        }

        /// <summary>
        /// Inner matrix area, inset by the same 6 pixels as Layout; it is used for the background,
        /// the hatch origin, the grid lines and the outer border.
        /// </summary>
        RectangleF MatrixBounds => RectangleF.Inflate(Bounds, -6, -6);
        protected override void Render(GH_Canvas canvas, Graphics graphics, GH_CanvasChannel channel)

        {
            // On the wire channel only the incoming wires are drawn, using the owner's wire
            // display setting; the body is drawn on the object channel.
            if (channel == GH_CanvasChannel.Wires)

            {
                RenderIncomingWires(canvas.Painter, Owner.Sources, Owner.WireDisplay);
                return;
            }
            if (channel == GH_CanvasChannel.Objects)

            {
                GH_Capsule capsule;
                // A parameter in the error state is drawn with the error palette; every other
                // state uses the normal one.
                if (Owner.RuntimeMessageLevel == GH_RuntimeMessageLevel.Error)

                {
                    capsule = GH_Capsule.CreateCapsule(Bounds, GH_Palette.Error, 5, 0);
                }
                else

                {
                    capsule = GH_Capsule.CreateCapsule(Bounds, GH_Palette.Normal, 5, 0);
                }
                capsule.AddInputGrip(InputGrip.Y);
                capsule.AddOutputGrip(OutputGrip.Y);
                capsule.Render(graphics, Selected, Owner.Locked, true);
                // The capsule holds drawing resources and is disposed as soon as it has been
                // rendered.
                capsule.Dispose();
                // Builds the cells here if Layout has not run yet, so the first draw has cells to
                // fill.
                if (_cells == null)

                {
                    Layout();
                }
                var bounds = GH_Convert.ToRectangle(MatrixBounds);
                // Semi-transparent white backing for the hatches and text, drawn over the capsule.
                var background = new SolidBrush(Color.FromArgb(100, Color.White));
                graphics.FillRectangle(background, bounds);
                background.Dispose();
                // Order matters: hatches first, text over them, then grid lines and the black
                // border last so nothing covers them.
                RenderMatrixCells(graphics);
                RenderMatrixContent(graphics);
                RenderMatrixEdges(graphics);
                graphics.DrawRectangle(Pens.Black, bounds);
            }
        }
        
        /// <summary>
        /// The rectangle of the cell at the given row and column of _cells.
        /// </summary>
        System.Drawing.Rectangle MatrixCell(int row, int column)

        {
            // Rows and columns must lie in 0..3; anything else throws before the cell array is
            // read.
            if (row < 0 || row > 3)

            {
                throw new IndexOutOfRangeException("x");
            }
            if (column < 0 || column > 3)

            {
                throw new IndexOutOfRangeException("y");
            }
            // Builds the cells on demand, so a cell can be asked for before Layout has run.
            if (_cells == null)

            {
                Layout();
            }
            if (_cells == null)

            {
                return Rectangle.Empty;
            }
            return _cells[row, column];
        }

        /// <summary>
        /// Fills some cell backgrounds with hatch patterns: rising diagonals on diagonal cells 0 to
        /// 2, falling diagonals on the first three cells of the bottom row, a 50 percent pattern on
        /// the bottom-right cell, and falling diagonals with the colours swapped on the first three
        /// cells of the right column; the other cells keep the plain backing.
        /// </summary>
        void RenderMatrixCells(Graphics G)

        {
            // Anchors the hatch pattern to the matrix corner so the stripes stay fixed to the grid
            // when the object is dragged.
            G.RenderingOrigin = GH_Convert.ToPoint(MatrixBounds.Location);
            var dark = Color.FromArgb(15, Color.Black);
            var light = Color.FromArgb(40, Color.White);
            Brush brush = null;
            brush = new System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.DarkUpwardDiagonal, dark, light);
            G.FillRectangle(brush, MatrixCell(0, 0));
            G.FillRectangle(brush, MatrixCell(1, 1));
            G.FillRectangle(brush, MatrixCell(2, 2));
            brush.Dispose();
            brush = new System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.DarkDownwardDiagonal, dark, light);
            G.FillRectangle(brush, MatrixCell(3, 0));
            G.FillRectangle(brush, MatrixCell(3, 1));
            G.FillRectangle(brush, MatrixCell(3, 2));
            brush.Dispose();
            brush = new System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.Percent50, dark, light);
            G.FillRectangle(brush, MatrixCell(3, 3));
            brush.Dispose();
            // Foreground and background colours are swapped here, so the right column (M03, M13,
            // M23, where Rhino keeps the translation) shows light stripes on dark, unlike the
            // bottom row.
            brush = new System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.DarkDownwardDiagonal, light, dark);
            G.FillRectangle(brush, MatrixCell(0, 3));
            G.FillRectangle(brush, MatrixCell(1, 3));
            G.FillRectangle(brush, MatrixCell(2, 3));
            brush.Dispose();
        }

        /// <summary>
        /// Writes the 16 values of the owner's DisplayTransform into their cells, each one in the
        /// cell with the same row and column as its M index.
        /// </summary>
        void RenderMatrixContent(Graphics G)

        {
            // The first element of the graphics transform is the horizontal scale, that is, the
            // canvas zoom; at 0.5 or below no text is drawn.
            var m_text = G.Transform.Elements[0];
            if (m_text <= 0.5)

            {
                return;
            }
            // Text fades in with zoom: alpha blends from 0 at zoom 0.5 to 255 at zoom 1.0, so at
            // zoom 0.75 it is about half opaque.
            var alpha = Convert.ToInt32(GH_GraphicsUtil.BlendInteger(0.5, 1.0, 0, 255, m_text));
            var transform = Owner.DisplayTransform;
            // Values are centred on one line in their cells; a value wider than its cell is cut
            // off with an ellipsis instead of wrapping.
            var stringFormat = new StringFormat(StringFormatFlags.NoWrap)

            {
                Alignment = StringAlignment.Center,
                LineAlignment = StringAlignment.Center,
                Trimming = StringTrimming.EllipsisCharacter
            };
            var brush = new SolidBrush(Color.FromArgb(alpha, Color.Black));
            // At exactly 100% zoom the crisp hint is used; any other zoom uses smooth text.
            if (m_text.Equals(1))

            {
                G.TextRenderingHint = GH_TextRenderingConstants.GH_CrispText;
            }
            else

            {
                G.TextRenderingHint = GH_TextRenderingConstants.GH_SmoothText;
            }
            var dblLayout="0."+new string('0',Owner.Digits) ;
            G.DrawString(transform.M00.ToString(dblLayout), GH_FontServer.ConsoleSmallAdjusted, brush, MatrixCell(0, 0),
stringFormat);
            G.DrawString(transform.M01.ToString(dblLayout), GH_FontServer.ConsoleSmallAdjusted, brush, MatrixCell(0, 1),
stringFormat);
            G.DrawString(transform.M02.ToString(dblLayout), GH_FontServer.ConsoleSmallAdjusted, brush, MatrixCell(0, 2),
stringFormat);
            G.DrawString(transform.M03.ToString(dblLayout), GH_FontServer.ConsoleSmallAdjusted, brush, MatrixCell(0, 3),
stringFormat);
            G.DrawString(transform.M10.ToString(dblLayout), GH_FontServer.ConsoleSmallAdjusted, brush, MatrixCell(1, 0),
stringFormat);
            G.DrawString(transform.M11.ToString(dblLayout), GH_FontServer.ConsoleSmallAdjusted, brush, MatrixCell(1, 1),
stringFormat);
            G.DrawString(transform.M12.ToString(dblLayout), GH_FontServer.ConsoleSmallAdjusted, brush, MatrixCell(1, 2),
stringFormat);
            G.DrawString(transform.M13.ToString(dblLayout), GH_FontServer.ConsoleSmallAdjusted, brush, MatrixCell(1, 3),
stringFormat);
            G.DrawString(transform.M20.ToString(dblLayout), GH_FontServer.ConsoleSmallAdjusted, brush, MatrixCell(2, 0),
stringFormat);
            G.DrawString(transform.M21.ToString(dblLayout), GH_FontServer.ConsoleSmallAdjusted, brush, MatrixCell(2, 1),
stringFormat);
            G.DrawString(transform.M22.ToString(dblLayout), GH_FontServer.ConsoleSmallAdjusted, brush, MatrixCell(2, 2),
stringFormat);
            G.DrawString(transform.M23.ToString(dblLayout), GH_FontServer.ConsoleSmallAdjusted, brush, MatrixCell(2, 3),
stringFormat);
            G.DrawString(transform.M30.ToString(dblLayout), GH_FontServer.ConsoleSmallAdjusted, brush, MatrixCell(3, 0),
stringFormat);
            G.DrawString(transform.M31.ToString(dblLayout), GH_FontServer.ConsoleSmallAdjusted, brush, MatrixCell(3, 1),
stringFormat);
            G.DrawString(transform.M32.ToString(dblLayout), GH_FontServer.ConsoleSmallAdjusted, brush, MatrixCell(3, 2),
stringFormat);
            G.DrawString(transform.M33.ToString(dblLayout), GH_FontServer.ConsoleSmallAdjusted, brush, MatrixCell(3, 3),
stringFormat);
            brush.Dispose();
            stringFormat.Dispose();
        }

        /// <summary>
        /// Draws the three inner vertical and three inner horizontal grid lines; Render draws the
        /// outer border afterwards.
        /// </summary>
        void RenderMatrixEdges(Graphics G)

        {
            var penLgt = new Pen(Color.FromArgb(40, Color.Black));
            var penOff = new Pen(Color.FromArgb(255, Color.Black));
            var penOnn = new Pen(Color.FromArgb(100, Color.White));
            var bounds = GH_Convert.ToRectangle(MatrixBounds);
            // At 100% zoom the lines are drawn without anti-aliasing; at any other zoom they are
            // anti-aliased.
            if (G.Transform.Elements[0] == 1)

            {
                G.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.None;
            }
            else

            {
                G.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
            }
            // Diagonal cell i gives both the right edge of column i and the bottom edge of row i,
            // so each pass draws one full-height and one full-width separator.
            for (int i = 0; i < 3; i++)

            {
                var cel = MatrixCell(i, i);
                int x, x2, y, y2;
                x = cel.Right;
                x2 = x;
                y = bounds.Y;
                y2 = bounds.Bottom;
                G.DrawLine(penOff, x, y, x2, y2);
                y = cel.Bottom;
                y2 = y;
                x = bounds.X;
                x2 = bounds.Right;
                G.DrawLine(penOff, x, y, x2, y2);
            }
            penLgt.Dispose();
            penOff.Dispose();
            penOnn.Dispose();
        }

    }

    /// <summary>
    /// Parameter that displays the transforms passing through it; it collects list data and keeps
    /// the first non-null transform for display.
    /// </summary>
    public class TransformMatrix : GH_Param<GH_Transform>

    {
        /// <summary>
        /// Decimal places shown in every cell; 3 until it is changed from the menu or read from a
        /// file.
        /// </summary>
        int _decimals = 3;
        public TransformMatrix()
         : base(new GH_InstanceDescription("变换矩阵", "Matrix", "一个4x4的变换矩阵", "变换", "实用"), GH_ParamAccess.list)

        {
            // Identity until data has been collected, so a new object shows the identity matrix.
            DisplayTransform = Rhino.Geometry.Transform.Identity;
        }
        public override void CreateAttributes()

        {
            // Replaces the default attributes so the parameter is drawn as a matrix grid.
            m_attributes = new TransformMatrixAttributes(this);
        }
        public override Guid ComponentGuid

        {
            get { return new Guid("93c24899-f456-4785-84f2-314958b9347b"); }
        }
        public override GH_Exposure Exposure

        {
            get { return GH_Exposure.secondary | GH_Exposure.obscure; }
        }
        protected override Bitmap Icon => Properties.Resources.MatrixDisplay_24x24;
    /// <summary>
    /// The matrix whose values are drawn; only the two collection methods below set it.
    /// </summary>
    public Rhino.Geometry.Transform DisplayTransform { get; private set; }
    /// <summary>
    /// The setter clamps to 2..10, so 12 becomes 10 and 1 becomes 2. The menu handler and Read
    /// write _decimals directly, not through this setter.
    /// </summary>
    public int Digits
    {
        get
        {
            return _decimals;
        }
        set
        {
            _decimals = value;
            _decimals = Math.Min(_decimals, 10);
            _decimals = Math.Max(_decimals, 2);
        }
    }
    /// <summary>
    /// On this collection path the parameter keeps no data and the display falls back to the
    /// identity matrix.
    /// </summary>
    protected override void CollectVolatileData_Custom()
    {
        VolatileData.Clear();
        DisplayTransform = Rhino.Geometry.Transform.Identity;
    }
    protected override void CollectVolatileData_FromSources()
    {
        // The base call copies the data from the sources first. The display is then reset and set
        // to the first non-null item in enumeration order, so a list shows only its first valid
        // transform, and an empty or all-null input shows the identity matrix.
        base.CollectVolatileData_FromSources();
        DisplayTransform = Rhino.Geometry.Transform.Identity;
        foreach (GH_Transform transform in m_data)
        {
            if (transform != null)
            {
                DisplayTransform = transform.Value;
                return;
            }
        }
    }

    /// <summary>
    /// Adds the wire display and disconnect entries, then one checkable entry for each digit count
    /// from 2 to 8, with the current count checked; all of them share one click handler.
    /// </summary>
    public override void AppendAdditionalMenuItems(System.Windows.Forms.ToolStripDropDown menu)
    {
        Menu_AppendWireDisplay(menu);
        Menu_AppendDisconnectWires(menu);
        GH_DocumentObject.Menu_AppendSeparator(menu);
        GH_DocumentObject.Menu_AppendItem(menu, "2 小数位", Menu_DigitsClicked, true, _decimals == 2);
        GH_DocumentObject.Menu_AppendItem(menu, "3 小数位", Menu_DigitsClicked, true, _decimals == 3);
        GH_DocumentObject.Menu_AppendItem(menu, "4 小数位", Menu_DigitsClicked, true, _decimals == 4);
        GH_DocumentObject.Menu_AppendItem(menu, "5 小数位", Menu_DigitsClicked, true, _decimals == 5);
        GH_DocumentObject.Menu_AppendItem(menu, "6 小数位", Menu_DigitsClicked, true, _decimals == 6);
        GH_DocumentObject.Menu_AppendItem(menu, "7 小数位", Menu_DigitsClicked, true, _decimals == 7);
        GH_DocumentObject.Menu_AppendItem(menu, "8 小数位", Menu_DigitsClicked, true, _decimals == 8);
        GH_DocumentObject.Menu_AppendSeparator(menu);
    }
    /// <summary>
    /// Reads the digit count back out of the clicked entry's text. The text must be exactly two
    /// space-separated words with an integer first, so "5 小数位" gives 5; any other text leaves the
    /// setting unchanged.
    /// </summary>
    private void Menu_DigitsClicked(Object sender, EventArgs e)
    {
        var item = sender as System.Windows.Forms.ToolStripMenuItem;
        if (item == null)
        {
            return;
        }

        var words = item.Text.Split(" ".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
        if (words.Length != 2)
        {
            return;
        }
        int digits;
        if (!int.TryParse(words[0], out digits))
        {
            return;
        }
        // Choosing the current count does nothing, so no empty undo record is made.
        if (_decimals == digits) return;
        // The undo record is taken before the change, so undoing restores the previous count.
        RecordUndoEvent("矩阵位数");
        _decimals = digits;
        // Column widths depend on the digit count, so the layout is expired and the canvas redrawn
        // to measure and paint the values again.
        Attributes.ExpireLayout();
        Instances.InvalidateCanvas();
    }
    public override bool Write(GH_IWriter writer)
    {
        // Stored under "Digits" alongside the base parameter data.
        writer.SetInt32("Digits", _decimals);
        return base.Write(writer);
    }
    public override bool Read(GH_IReader reader)
    {
        // Reset to 3 first, so a file without a "Digits" entry loads with the default instead of
        // keeping the current value.
        _decimals = 3;
        reader.TryGetInt32("Digits", ref _decimals);
        return base.Read(reader);
    }
}
}
