/*
 * Evaluates a curve's derivatives at a parameter through a user-adjustable set of outputs: output
 * 0 is the point, and each vector output i receives the i-th derivative. SolveInstance requests as
 * many derivatives as there are vector outputs and fills the outputs. It also collects short
 * preview arrows and their order tags in m_lines and m_tags; these are reset on the first
 * iteration and cleared by ClearData. ClippingBox and DrawViewportWires read those lists to draw
 * each derivative's direction with a numbered dot. The variable-parameter methods let outputs be
 * added or removed only at the end, and VariableParameterMaintenance then renames them.
 */
using Grasshopper.GUI;
using Grasshopper.GUI.Canvas;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Attributes;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;
using Rhino.Display;
using Rhino.Geometry;
using System;
using System.Collections.Generic;
using System.Drawing;


namespace AnalysisComponents
{
  /// <summary>
  /// CurveDerivatives Class
  /// </summary>
  public class Component_CurveDerivativesAttributes : GH_ComponentAttributes
  {
    public Component_CurveDerivativesAttributes(Component_CurveDerivatives owner)
      : base(owner)
    { }
    /// <summary>
    /// Builds the standard tooltip first, then replaces only its description with a note that the
    /// preview arrows show direction, not magnitude.
    /// </summary>
    public override void SetupTooltip(PointF canvasPoint, GH_TooltipDisplayEventArgs e)
    {
      base.SetupTooltip(canvasPoint, e);
      e.Description = "注意:视窗中的导数向量\n仅指示方向,而非程度。";
    }
  }

  public class Component_CurveDerivatives : GH_Component, IGH_VariableParameterComponent
  {
    #region Component registration override
    /// <summary>
    /// Component to derivate
    /// </summary>
    public Component_CurveDerivatives()
      : base("导数", "CDiv", "在指定参数处求曲线的导数。", "曲线", "Analysis")
    { }

    /// <summary>
    /// Installs the attributes class above so that the custom tooltip is used.
    /// </summary>
    public override void CreateAttributes()
    {
      m_attributes = new Component_CurveDerivativesAttributes(this);
    }
    /// <summary>
    /// Component input parameters registration
    /// </summary>
    /// <param name="pManager"></param>
    protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "要求值的曲线", GH_ParamAccess.item);
      pManager.AddNumberParameter("参数", "t", "曲线区间内要求值的参数", GH_ParamAccess.item);      
    }
    /// <summary>
    /// Component output parameters
    /// </summary>
    /// <param name="pManager"></param>
    protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
    {
      pManager.AddPointParameter("点", "P", "曲线上{t}处的点", GH_ParamAccess.item);
      // Starts with a single unnamed vector output; the maintenance call that follows names it as
      // the first derivative.
      pManager.AddVectorParameter("", "", "", GH_ParamAccess.item);      
      VariableParameterMaintenance();
    }
    #endregion Registration

    /// <summary>
    /// Preview lines gathered across all iterations of the current solution. m_tags holds the
    /// derivative order for the line at the same index, so both lists grow together.
    /// </summary>
    private List<Line> m_lines;
    private List<int> m_tags;

    /// <summary>
    /// Clean up the component
    /// </summary>
    public override void ClearData()
    {
      m_lines = null;
      m_tags = null;
      base.ClearData();
    }
    /// <summary>
    /// Actual solver
    /// </summary>
    /// <param name="DA"></param>
    protected override void SolveInstance(IGH_DataAccess DA)
    {
      // Rebuilding the lists on the first iteration keeps arrows from an earlier solution from
      // piling up; later iterations append to them.
      if (DA.Iteration == 0)
      {
        m_lines = new List<Line>();
        m_tags = new List<int>();
      }

      Curve crv = null;
      if (!DA.GetData(0, ref crv))
        return;

      double t = 0.0;
      if (!DA.GetData(1, ref t))
        return;
      if (!Rhino.RhinoMath.IsValidDouble(t))
        return;      
      
      // The count leaves out output 0. With three outputs this requests 2 derivatives and gets
      // back three vectors: the position at index 0, then derivatives 1 and 2.
      Vector3d[] derivatives = crv.DerivativeAt(t, Params.Output.Count-1);        
      if (derivatives == null)
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "曲线于此处无法被求值:" + t);
        return;
      }

      //Assing data to parameters
      for (int i = 0; i < Params.Output.Count; i++)
      {
        // Stops early if the returned array is shorter than the output list.
        if (i >= derivatives.Length)
          break;
        DA.SetData(i, derivatives[i]);
      }

      // Each derivative is unitized below, so every arrow gets the same length of 5% of the curve
      // length, for example 0.5 on a 10-unit curve; only the direction is shown.
      double length = crv.GetLength();
      length *= 0.05;
      for (int i = 1; i < derivatives.Length; i++)
      {
        // derivatives[0] is the position, so every arrow starts at the evaluated point.
        Point3d start = new Point3d(derivatives[0]);
        Vector3d dir = derivatives[i];
        dir.Unitize();
        dir *= length;
        m_lines.Add(new Line(start, dir));

        m_tags.Add(i);
      }            
    }

    /// <summary>
    /// Update BBox with arrow lines
    /// </summary>
    public override BoundingBox ClippingBox
    {
      get
      {
        // Adds every preview line to the box so that arrows reaching past the curve's own extent
        // are not clipped in the viewport.
        BoundingBox bbox = base.ClippingBox;
        if (m_lines != null)
        {
          foreach (Line l in m_lines)
            bbox.Union(l.BoundingBox);
        }
        return bbox;
      }
    }

    /// <summary>
    /// Override drawing
    /// </summary>
    /// <param name="args"></param>
    public override void DrawViewportWires(IGH_PreviewArgs args)
    {
      base.DrawViewportWires(args);
      if (m_lines != null)
      {
        Color clr = args.WireColour;
        // When the component is selected, the arrows use the selection wire colour.
        if (Attributes != null && Attributes.Selected)
          clr = args.WireColour_Selected;
        args.Display.DrawLines(m_lines, clr);

        // tag dots
        for (int i = 0; i < m_lines.Count; i++)
          args.Display.DrawDot(m_lines[i].To, m_tags[i].ToString());         
      }     
    }

    /// <summary>
    /// Created on first request and shared by all instances: eight display bitmaps, indexed 0 to 7.
    /// </summary>
    static DisplayBitmap[] m_bitmaps = null;
    DisplayBitmap[] ParticleBitmaps()
    {
      if (m_bitmaps == null)
      {
        m_bitmaps = new DisplayBitmap[8];
        m_bitmaps[0] = new DisplayBitmap(CurveComponents.Properties.Resources.CurveDerivative0);
        m_bitmaps[1] = new DisplayBitmap(CurveComponents.Properties.Resources.CurveDerivative1);
        m_bitmaps[2] = new DisplayBitmap(CurveComponents.Properties.Resources.CurveDerivative2);
        m_bitmaps[3] = new DisplayBitmap(CurveComponents.Properties.Resources.CurveDerivative3);
        m_bitmaps[4] = new DisplayBitmap(CurveComponents.Properties.Resources.CurveDerivative4);
        m_bitmaps[5] = new DisplayBitmap(CurveComponents.Properties.Resources.CurveDerivative5);
        m_bitmaps[6] = new DisplayBitmap(CurveComponents.Properties.Resources.CurveDerivative6);
        m_bitmaps[7] = new DisplayBitmap(CurveComponents.Properties.Resources.CurveDerivative7);
      }
      return m_bitmaps;
    }

    /// <summary>
    /// Code hiding
    /// </summary>
    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.tertiary | GH_Exposure.obscure; }
    }

    /// <summary>
    /// GUID that uniquelly identifies this component in component map
    /// </summary>
    public override Guid ComponentGuid
    {
      get { return new Guid("{AB14760F-87A6-462e-B481-4A2C26A9A0D7}"); }
    }


    /// <summary>
    /// Component Icon definition
    /// </summary>
    protected override System.Drawing.Bitmap Icon
    {
      get
      {
        return CurveComponents.Properties.Resources.CurveDerivatives_24x24;
      }
    }
    #region Variable Parameter handling

    /// <summary>
    /// Insertion is allowed only on the output side, never at index 0, and only by appending after
    /// the last output. Once 7 outputs exist the count check refuses, so there can be at most the
    /// point plus 6 derivative outputs.
    /// </summary>
    public bool CanInsertParameter(GH_ParameterSide side, int index)
    {
      if (side == GH_ParameterSide.Input) return false;
      if (index == 0) return false; // Can't prepend as first parameter, unless we display Plane somehow.
      if (Params.Output.Count > 6) // GH limitation
        return false;
      if (index < Params.Output.Count) return false; // Need to insert at the end
      return true;
    }

    /// <summary>
    /// Only the last output may be removed, and only while at least two outputs exist. Output 0 is
    /// therefore never removable.
    /// </summary>
    public bool CanRemoveParameter(GH_ParameterSide side, int index)
    {
      if (side == GH_ParameterSide.Input)
        return false;
      if (Params.Output.Count < 2)
        return false;
      if (index < (Params.Output.Count - 1))
        return false;
      return true;
    }

    /// <summary>
    /// Each new output is a plain vector parameter; VariableParameterMaintenance gives it its names
    /// afterwards.
    /// </summary>
    public IGH_Param CreateParameter(GH_ParameterSide side, int index)
    {
      var param = new Param_Vector();
      return param;
    }

    /// <summary>
    /// The component keeps no state tied to a single output, so removal needs no extra cleanup.
    /// </summary>
    public bool DestroyParameter(GH_ParameterSide side, int index)
    {
      return true;
    }
    /// <summary>
    /// Updates nicknames and numbered suffixes
    /// </summary>
    // Adjusts all naming conventions after a parameter has been removed or inserted.
    public void VariableParameterMaintenance()
    {
      string[] indices = { "0", "1", "2", "3", "4", "5", "6", "7", "8", "9" };
      string[] meaning = { "位置", "速度", "加速度", "加²速度", "加³速度" };
      string[] orders = { "Zeroth", "第一", "第二", "Third", "Fourth", "Fifth", "Sixth", "Seventh", "Eighth", "Ninth", "Tenth" };

      // Output 0 is the point and keeps its registered names; only the vector outputs, from index
      // 1 on, are renamed.
      for (int i = 1; i < Params.Output.Count; i++)
      {
        string index = i.ToString();
        string nickname = "d" + i.ToString();
        string note = string.Empty;
        // Adds an English ordinal suffix chosen by the last digit, so 3 becomes 3rd.
        switch (index[index.Length - 1])
        {
          case '1':
            index = index + "st"; break;
          case '2':
            index = index + "nd"; break;
          case '3':
            index = index + "rd"; break;
          case '0':
          case '4':
          case '5':
          case '6':
          case '7':
          case '8':
          case '9':
            index = index + "th"; break;
        }


        // Below 10, the plain digit from indices replaces the suffixed text in both name and
        // nickname. For example, output 2 gets nickname 2, and its name and description use the
        // digit 2.
        if (i < indices.Length)
          index = indices[i];


        if (i < indices.Length)
          nickname = indices[i];


        // Orders 1 to 4 get a parenthesised meaning from the meaning array appended to the
        // description; higher orders get no note.
        if (i < meaning.Length)
          note = meaning[i];
        if (!string.IsNullOrEmpty(note)) note = " (" + note + ")";


        IGH_Param output = Params.Output[i];
        output.NickName = nickname;
        output.Name = "第" + index + "阶导数";
        output.Description = "曲线t处的第" + index + "阶导数" + note;
        // Fixed nicknames keep users from renaming an output away from its derivative order.
        output.MutableNickName = false;
      }
    }
  }
  #endregion
}
