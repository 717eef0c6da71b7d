using System;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;

using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

using GH_IO.Serialization;

using Rhino;
using Rhino.Geometry;
using Rhino.DocObjects;
using Rhino.Collections;
using Rhino.Geometry.Intersect;

namespace XformComponents
{
  /// <summary>
  /// Parameter that displays a matrix on the canvas.
  /// </summary>
  public class DisplayMatrix : GH_Param<GH_Matrix>
  {
    /// <summary>
    /// Default of 3. Write and Read treat 3 as the value implied by a missing Digits entry.
    /// </summary>
    private int m_digits = 3;

    /// <summary>
    /// Initializes a new instance of the DisplayMatrix class
    /// </summary>
    public DisplayMatrix()
      : base(new GH_InstanceDescription("显示矩阵", "Matrix", "显示一个矩阵", "数学", "Matrix"))
    {
    }

    /// <summary>
    /// Creates a new instance of display matrix attributes
    /// </summary>
    public override void CreateAttributes()
    {
      m_attributes = new DisplayMatrixAttributes(this);
    }

    /// <summary>
    /// Gets the unique ID for this component. Do not change this ID after release.
    /// </summary>
    public override Guid ComponentGuid
    {
      get { return new Guid("{B6D27AA4-A61F-4d08-B76E-1105FEF0E9E4}"); }
    }

    /// <summary>
    /// The exposure of this component determines in what tabs it will display. A
    /// component can have multiple exposures.
    /// </summary>
    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.primary; }
    }

    /// <summary>
    /// Icon for this component
    /// </summary>
    protected override System.Drawing.Bitmap Icon
    {
      get { return Properties.Resources.DisplayMatrix_24x24; }
    }

    /// <summary>
    /// The number of decimal places to display.
    /// </summary>
    public int Digits
    {
      get { return m_digits; }
      set
      {
        // Clamped to 0..10, so 12 becomes 10 and -1 becomes 0.
        m_digits = value;
        m_digits = Math.Min(m_digits, 10);
        m_digits = Math.Max(m_digits, 0);
      }
    }

    /// <summary>
    /// The current matrix
    /// </summary>
    public Rhino.Geometry.Matrix CurrentMatrix
    {
      get
      {
        if (m_data.IsEmpty)
          return null;

        var m = m_data.get_FirstItem(true);
        if (m == null)
          return null;
        return m.Value;
      }
    }

    /// <summary>
    /// Custom UI.
    /// </summary>
    public override void AppendAdditionalMenuItems(ToolStripDropDown menu)
    {
      Menu_AppendWireDisplay(menu);
      Menu_AppendDisconnectWires(menu);
      Menu_AppendSeparator(menu);

      // Labels must stay a number (or 无) followed by one space-separated word, because
      // Menu_DigitsClicked parses the digit count back out of the text.
      Menu_AppendItem(menu, "无 小数位(&N)", Menu_DigitsClicked, true, (m_digits == 0));
      Menu_AppendItem(menu, "1 小数位", Menu_DigitsClicked, true, (m_digits == 1));
      Menu_AppendItem(menu, "2 小数位", Menu_DigitsClicked, true, (m_digits == 2));
      Menu_AppendItem(menu, "3 小数位", Menu_DigitsClicked, true, (m_digits == 3));
      Menu_AppendItem(menu, "4 小数位", Menu_DigitsClicked, true, (m_digits == 4));
      Menu_AppendItem(menu, "5 小数位", Menu_DigitsClicked, true, (m_digits == 5));
      Menu_AppendItem(menu, "6 小数位", Menu_DigitsClicked, true, (m_digits == 6));
      Menu_AppendItem(menu, "7 小数位", Menu_DigitsClicked, true, (m_digits == 7));
      Menu_AppendItem(menu, "8 小数位", Menu_DigitsClicked, true, (m_digits == 8));

      Menu_AppendSeparator(menu);
    }

    private void Menu_DigitsClicked(Object sender, EventArgs e)
    {
      var item = sender as ToolStripMenuItem;
      if (item == null)
        return;

      // "3 小数位" splits into two parts and yields 3, and "无 小数位(&N)" yields 0. Any other shape is
      // ignored.
      var parts = item.Text.Split(" ".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
      if (parts.Length != 2)
        return;

      int d;
      if (parts[0].Equals("无", StringComparison.OrdinalIgnoreCase))
        d = 0;
      else
      {
        if (!Int32.TryParse(parts[0], out d))
          return;
      }

      // An unchanged choice records no undo and leaves the layout cached.
      if (m_digits == d)
        return;

      // Undo is recorded before the change so it captures the old digit count.
      RecordUndoEvent("矩阵位数");
      Digits = d;
      // Expiring the layout rebuilds the cell text with the new format.
      Attributes.ExpireLayout();
      Instances.InvalidateCanvas();
    }

    /// <summary>
    /// Stores additional information on the [de]serialized archive.
    /// </summary>
    /// <param name="writer"></param>
    /// <returns></returns>
    public override bool Write(GH_IWriter writer)
    {
      // Only a non-default count is stored, and Read falls back to 3 when the entry is absent.
      if (m_digits != 3)
        writer.SetInt32("Digits", m_digits);

      return base.Write(writer);
    }

    /// <summary>
    /// Reads additional information on the [de]serialized archive.
    /// </summary>
    /// <param name="reader"></param>
    /// <returns></returns>
    public override bool Read(GH_IReader reader)
    {
      // Reset first so an archive without Digits yields the default 3, not the current value.
      m_digits = 3;
      reader.TryGetInt32("Digits", ref m_digits);

      return base.Read(reader);
    }
  }
}
