/*
 * Draws the owner's matrix data on the canvas as a resizable grid. LayoutMatrix turns the owner's
 * volatile data and Digits into a cached set of grid-line positions and text cells sized to the
 * current Bounds. Render draws the capsule first, then builds that cache on demand and paints
 * lines and text from it. ExpireLayout drops the cache, so any change to bounds, data or digit
 * count shows on the next render. A null matrix, no matrix or several matrices produce one message
 * cell covering the whole box instead of a grid.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using Grasshopper.GUI.Canvas;
using Grasshopper.GUI;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Attributes;
using Grasshopper.Kernel.Types;

namespace XformComponents
{
  /// <summary>
  /// Matrix display attributes
  /// </summary>
  public class DisplayMatrixAttributes : GH_ResizableAttributes<DisplayMatrix>
  {
    #region custom structure

    /// <summary>
    /// A Row and Column of -1 mark a message cell that fills the whole box rather than a matrix
    /// entry.
    /// </summary>
    private struct Cell
    {
      public Rectangle Rectangle;
      public string Content;
      public int Row;
      public int Column;
    }

    #endregion

    #region fields

    /// <summary>
    /// Cached layout shared by LayoutMatrix and Render; null means it must be rebuilt. m_columns
    /// holds x and m_rows holds y pixel coordinates of interior grid lines only.
    /// </summary>
    System.Collections.Generic.List<Cell> m_cells;
    System.Collections.Generic.List<int> m_columns;
    System.Collections.Generic.List<int> m_rows;

    #endregion

    #region constructor

    /// <summary>
    /// Make the new attributes class associated with a matrix display.
    /// </summary>
    /// <param name="owner">owner</param>
    internal DisplayMatrixAttributes(DisplayMatrix owner)
      : base(owner)
    {
      Pivot = new PointF(0, 0);
      // Default 150 by 100 box placed at the pivot; the user can resize it down to MinimumSize.
      Bounds = new RectangleF(Pivot, new SizeF(150, 100));
    }

    #endregion

    #region properties

    /// <summary>
    /// Smallest size the display can be resized to.
    /// </summary>
    protected override Size MinimumSize
    {
      get { return new Size(40, 40); }
    }

    /// <summary>
    /// Width of the resizing borders.
    /// </summary>
    protected override Padding SizingBorders
    {
      get { return new Padding(8); }
    }

    #endregion

    #region methods

    /// <summary>
    /// Called when the layout needs to be expired.
    /// </summary>
    public override void ExpireLayout()
    {
      base.ExpireLayout();
      // Nulling the cache makes the next Render call LayoutMatrix, so a Digits change or resize is
      // picked up.
      m_cells = null;
      m_columns = null;
      m_rows = null;
    }

    /// <summary>
    /// Calculates the grid lines and cells for rendering.
    /// </summary>
    private void LayoutMatrix()
    {
      m_columns = new System.Collections.Generic.List<int>();
      m_rows = new System.Collections.Generic.List<int>();
      m_cells = new System.Collections.Generic.List<Cell>();

      var box = GH_Convert.ToRectangle(Bounds);

      // DataCount counts items across all branches, so only exactly one item in the whole tree
      // gets a grid.
      int count = Owner.VolatileData.DataCount;
      if (count == 1)
      {
        var ghMatrix = Owner.VolatileData.get_Branch(0)[0] as GH_Matrix;
        if (ghMatrix == null || ghMatrix.Value == null)
        {
          Cell empty;
          empty.Row = -1;
          empty.Column = -1;
          empty.Rectangle = box;
          empty.Content = "空值矩阵";
          m_cells.Add(empty);
          return;
        }

        var matrix = ghMatrix.Value;

        int row_count = matrix.RowCount;
        int column_count = matrix.ColumnCount;

        // Starting at 1 and stopping before row_count gives n-1 interior lines for n rows. With Y
        // 0, Height 100 and 3 rows, y is 33.33 and 66.67, floored to 33 and 66.
        for (int r = 1; r < row_count; r++)
        {
          double y = box.Y + (double)r / (double)row_count * box.Height;
          m_rows.Add(Convert.ToInt32(Math.Floor(y)));
        }

        for (int c = 1; c < matrix.ColumnCount; c++)
        {
          double x = box.X + (double)c / (double)column_count * box.Width;
          m_columns.Add(Convert.ToInt32(Math.Floor(x)));
        }

        // With Digits 3 the format is "{0:0.000}", so 1.23456 shows as "1.235"; Digits 0 gives
        // "{0:0}", a rounded whole number.
        string stringFormat;
        if (Owner.Digits == 0)
          stringFormat = "{0:0}";
        else
          stringFormat = "{0:0." + new string('0', Owner.Digits) + "}";

        for (int r = 0; r < row_count; r++)
          for (int c = 0; c < column_count; c++)
          {
            double value = matrix[r, c];
            // Edges use the same fractions and flooring as the grid lines, so cell borders land
            // exactly on drawn lines and neighbouring cells share edges.
            double ix_a = box.X + (double)c / (double)column_count * box.Width;
            double ix_b = box.X + (double)(c + 1) / (double)column_count * box.Width;
            double iy_a = box.Y + (double)r / (double)row_count * box.Height;
            double iy_b = box.Y + (double)(r + 1) / (double)row_count * box.Height;

            Cell item;
            item.Rectangle = Rectangle.FromLTRB(
              Convert.ToInt32(Math.Floor(ix_a)),
              Convert.ToInt32(Math.Floor(iy_a)),
              Convert.ToInt32(Math.Floor(ix_b)),
              Convert.ToInt32(Math.Floor(iy_b)));
            item.Column = c;
            item.Row = r;
            item.Content = string.Format(stringFormat, value);

            m_cells.Add(item);
          }
      }
      else
      {
        Cell item;
        item.Row = -1;
        item.Column = -1;
        item.Rectangle = box;
        if (count == 0)
          item.Content = "无矩阵";
        else
          item.Content = "多个矩阵";

        m_cells.Add(item);
      }
    }

    /// <summary>
    /// Renders the incoming wires and the matrix grid to the supplied canvas.
    /// </summary>
    /// <param name="canvas">Canvas to render to.</param>
    /// <param name="graphics">Graphics surface of canvas.</param>
    /// <param name="channel">Rendering channel.</param>
    protected override void Render(GH_Canvas canvas, Graphics graphics, GH_CanvasChannel channel)
    {
      if (channel == GH_CanvasChannel.Wires)
      {
        // Wires are drawn on their own channel, before objects, so the method returns without
        // touching the grid.
        RenderIncomingWires(canvas.Painter, Owner.Sources, Owner.WireDisplay);
        return;
      }

      if (channel == GH_CanvasChannel.Objects)
      {
        var box = GH_Convert.ToRectangle(Bounds);
        var capsule = GH_Capsule.CreateCapsule(box, GH_Palette.Normal, 0, 0);
        capsule.AddInputGrip(this.InputGrip.Y);
        capsule.Render(graphics, Selected, Owner.Locked, false);
        capsule.Dispose();

        // This value is the alpha for grid lines and text; when it is zero only the capsule is
        // drawn.
        int renderSize = GH_Canvas.ZoomFadeLow;
        if (renderSize == 0)
          return;

        canvas.SetSmartTextRenderingHint();

        // Layout is built lazily on the first render after construction or ExpireLayout.
        if (m_cells == null)
          LayoutMatrix();
        if (m_rows == null)
          return;
        if (m_columns == null)
          return;
        if (m_cells == null)
          return;

        var style = GH_CapsuleRenderEngine.GetImpliedStyle(GH_Palette.Normal, Selected, Owner.Locked, false);
        var penEdge = new Pen(Color.FromArgb(renderSize, style.Edge));
        var brushText = new SolidBrush(Color.FromArgb(renderSize, style.Text));

        foreach (int x in m_columns)
          graphics.DrawLine(penEdge, x, box.Top, x, box.Bottom);
        foreach (int y in m_rows)
          graphics.DrawLine(penEdge, box.Left, y, box.Right, y);

        foreach (var cell in m_cells)
          graphics.DrawString(cell.Content, GH_FontServer.ConsoleSmallAdjusted, brushText, cell.Rectangle, GH_TextRenderingConstants.CenterCenter);
      }
    }

    #endregion
  }
}
