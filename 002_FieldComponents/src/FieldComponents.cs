/*
 * Grasshopper components that visualise a vector field across a rectangular section, plus a
 * symbol-display value type, its parameter and a component that builds it. The two section
 * components only supply PopulateMesh (and extra inputs), colouring each vertex of a mesh from the
 * field's tensor there. The arrow component splits the rectangle into a grid of cells and gathers
 * one line per cell across all solve iterations; ClippingBox and DrawViewportWires then read that
 * shared state. SymbolDisplay round-trips through a comma-separated key:value text (ParseString
 * and ToString) and through GH_IO keys, and its casts rely on that text.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;
using System.Collections;
using Grasshopper;
using Grasshopper.GUI;
using Grasshopper.GUI.Gradient;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Parameters;
using Rhino;
using Rhino.Geometry;
using FieldComponents.Properties;

namespace FieldComponents
{
  /// <summary>
  /// Colours each mesh vertex by the direction of the field's tensor there, one RGB channel per
  /// unit-vector component.
  /// </summary>
  public class FieldDirectionSection : AbstractFieldSection
  {
    public FieldDirectionSection()
      : base("方向显示", "FDir", "显示一个力场截面的力方向")
    { }

    protected override Bitmap Icon { get { return Resources.FieldDirectionSection_24x24; } }
    public override Guid ComponentGuid { get { return new Guid("{5BA20FAB-6D71-48ea-A98F-CB034DB6BBDC}"); } }

    /// <summary>
    /// Each unitized component in [-1,1] maps to a channel through (c+1)*127, clamped to 0..255.
    /// For example, t=(1,0,0) gives (254,127,127) and t=(0,0,-1) gives (127,127,0).
    /// </summary>
    protected override void PopulateMesh(GH_Field field, Mesh mesh, IGH_DataAccess DA)
    {
      for (int i = 0; i < mesh.Vertices.Count; i++)
      {
        Point3f pt = mesh.Vertices[i];

        Vector3d t = field.TensorAt(pt);
        if (!t.IsValid)
        {
          mesh.VertexColors[i] = Color.Black;
          continue;
        }
        // Unitize fails on a zero-length vector, which has no direction, so such vertices turn
        // black like invalid ones.
        if (!t.Unitize())
        {
          mesh.VertexColors[i] = Color.Black;
          continue;
        }

        double xx = (t.X + 1) * 127;
        double xy = (t.Y + 1) * 127;
        double xz = (t.Z + 1) * 127;

        // The cast truncates toward zero; for a unit vector the value already lies in 0..254, and
        // the clamp only guards against rounding.
        int ix = Math.Min(Math.Max((int)xx, 0), 255);
        int iy = Math.Min(Math.Max((int)xy, 0), 255);
        int iz = Math.Min(Math.Max((int)xz, 0), 255);
        mesh.VertexColors[i] = Color.FromArgb(ix, iy, iz);
      }
    }
  }
  /// <summary>
  /// Colours vertices by how far the field points along the section's normal, blending from C- at
  /// -1 to C+ at +1.
  /// </summary>
  public class FieldUpDownSection : AbstractFieldSection
  {
    public FieldUpDownSection()
      : base("垂直显示", "FPerp", "显示穿过一个截面的力场的垂直度")
    { }

    protected override Bitmap Icon { get { return Resources.FieldPerpendicularSection_24x24; } }
    public override Guid ComponentGuid { get { return new Guid("{BF106E4C-68F4-476f-B05B-9C15FB50E078}"); } }

    /// <summary>
    /// The colours are appended after the base inputs; PopulateMesh reads them at indices 3 and 4
    /// and reads the rectangle at index 1, so those indices depend on the order of the base inputs.
    /// </summary>
    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      base.RegisterInputParams(pManager);
      pManager.AddColourParameter("正向色彩", "C+", "正向(直上来)力的色彩", GH_ParamAccess.item, Color.White);
      pManager.AddColourParameter("负向色彩", "C-", "负向(直下去)力的色彩", GH_ParamAccess.item, Color.Black);
    }

    protected override void PopulateMesh(GH_Field field, Mesh mesh, IGH_DataAccess DA)
    {
      Rectangle3d Rc = Rectangle3d.Unset;
      if (!DA.GetData(1, ref Rc)) return;

      Color cp = Color.White;
      Color cn = Color.Black;
      if (!DA.GetData(3, ref cp)) return;
      if (!DA.GetData(4, ref cn)) return;

      // Maps the section plane onto WorldXY, so a transformed vector's Z is its component along
      // the section normal; vectors ignore the translation part.
      Transform xf = Transform.PlaneToPlane(Rc.Plane, Plane.WorldXY);

      // Grips sit at -1 for C- and +1 for C+; ColourAt(0) is the colour between them, used when a
      // vertex has no valid direction.
      GH_Gradient gg = new GH_Gradient();
      gg.AddGrip(-1, cn);
      gg.AddGrip(1, cp);

      for (int i = 0; i < mesh.Vertices.Count; i++)
      {
        Point3f pt = mesh.Vertices[i];

        Vector3d t = field.TensorAt(pt);
        if (!t.IsValid)
        {
          mesh.VertexColors[i] = gg.ColourAt(0);
          continue;
        }
        if (!t.Unitize())
        {
          mesh.VertexColors[i] = gg.ColourAt(0);
          continue;
        }

        // Unitizing first means Z is the cosine to the normal: a tensor along the normal gives 1
        // (C+), one lying in the plane gives 0, and one against the normal gives -1 (C-).
        t.Transform(xf);

        mesh.VertexColors[i] = gg.ColourAt(t.Z);
      }
    }
  }
  /// <summary>
  /// Previews one arrow per grid cell of a section rectangle, each aligned with the field's tensor
  /// at the cell centre; it has no outputs.
  /// </summary>
  public class FieldArrowSection : GH_Component
  {
    /// <summary>
    /// Lines gathered over every iteration of one solution; cleared on iteration 0 and drawn by the
    /// preview.
    /// </summary>
    List<Line> m_arrows;
    /// <summary>
    /// Union of all arrow bounds, added to the clipping box so the arrows aren't cut off.
    /// </summary>
    BoundingBox m_arrowBox;

    public FieldArrowSection()
      : base("张量显示", "FTensor", "显示一个力场截面的张量向量", "向量", "力场")
    { }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddFieldParameter("力场", "F", "要求值的力场", GH_ParamAccess.item);
      pManager.AddRectangleParameter("截面", "S", "描述截面的矩形", GH_ParamAccess.item);
      pManager.AddIntegerParameter("采样", "N", "截面采样数指标", GH_ParamAccess.item, 1000);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    { }

    protected override Bitmap Icon { get { return Resources.FieldArrowSection_24x24; } }
    public override GH_Exposure Exposure { get { return GH_Exposure.quarternary | GH_Exposure.obscure; } }
    public override Guid ComponentGuid { get { return new Guid("{08619B6D-F9C4-4cb2-ADCD-90959F08DC0D}"); } }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      if (DA.Iteration == 0)
      {
        m_arrows = new List<Line>();
        m_arrowBox = BoundingBox.Empty;
      }

      GH_Field field = null;
      if (!DA.GetData(0, ref field)) return;

      Rectangle3d R = Rectangle3d.Unset;
      if (!DA.GetData(1, ref R)) return;

      int num = 0;
      if (!DA.GetData(2, ref num)) return;
      // The error is reported without returning; the zero check on w and h below ends the solve
      // when ComputeWH yields no cells.
      if (num <= 0)
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "总数必须为正");

      int w, h;
      // ComputeWH turns the sample count into w columns and h rows for this rectangle.
      AbstractFieldSection.ComputeWH(R, num, out w, out h);
      if (w == 0 || h == 0) return;

      // Cells divide the normalised 0..1 range of each interval evenly, and ParameterAt maps it
      // back. For example, w=4 on X=[0,10] gives edges 0, 2.5, 5, 7.5 and 10.
      double spanU = 1.0 / w;
      double spanV = 1.0 / h;
      for (int i = 0; i < w; i++)
      {
        double u0 = R.X.ParameterAt((i + 0) * spanU);
        double u1 = R.X.ParameterAt((i + 1) * spanU);
        for (int j = 0; j < h; j++)
        {
          double v0 = R.Y.ParameterAt((j + 0) * spanV);
          double v1 = R.Y.ParameterAt((j + 1) * spanV);

          // The cell shares the section plane, so its centre lies on the section.
          Rectangle3d cell = new Rectangle3d(R.Plane, new Interval(u0, u1), new Interval(v0, v1));

          Line line = SampleLine(field, cell);
          // Zero-size cells and cells with an invalid or zero tensor return Line.Unset and are
          // skipped.
          if (line.IsValid)
          {
            m_arrows.Add(line);
            m_arrowBox.Union(line.BoundingBox);
          }
        }
      }
    }

    private Line SampleLine(GH_Field field, Rectangle3d cell)
    {
      Point3d cent = cell.Center;

      // Abs is needed because rectangle intervals can be decreasing, which makes Width or Height
      // negative.
      double len = 0.45 * Math.Min(Math.Abs(cell.Width), Math.Abs(cell.Height));
      if (len <= 0) return Line.Unset;

      Vector3d t = Vector3d.Zero;
      t = field.TensorAt(cent);
      if (!t.IsValid) return Line.Unset;
      if (t.IsZero) return Line.Unset;

      t.Unitize();
      t *= len;

      return new Line(cent - t, cent + t);
    }

    /// <summary>
    /// Extends the base box by all the arrows so the viewport doesn't clip them.
    /// </summary>
    public override BoundingBox ClippingBox
    {
      get
      {
        BoundingBox bbox = base.ClippingBox;
        bbox.Union(m_arrowBox);
        return bbox;
      }
    }

    /// <summary>
    /// Arrowhead size is a quarter of each line's length; m_arrows stays null until the first
    /// solve.
    /// </summary>
    public override void DrawViewportWires(IGH_PreviewArgs args)
    {
      base.DrawViewportWires(args);
      if (m_arrows == null) return;

      Color c = Attributes.Selected ? args.WireColour_Selected : args.WireColour;

      foreach (Line line in m_arrows)
      {
        args.Display.DrawLineArrow(line, c, 2, line.Length * 0.25);
      }
    }
  }


  /// <summary>
  /// Display settings for a point symbol: style, outer and hole radii, colours, edge width,
  /// rotation, and whether sizes are in world units. Its text form is comma-separated key:value
  /// items.
  /// </summary>
  public class SymbolDisplay : IGH_Goo, GH_IO.GH_ISerializable, IComparable<SymbolDisplay>
  {
    /// <summary>
    /// Write and Read must use the same keys, or stored values won't load back.
    /// </summary>
    const string IoSpaceKey = "WorldSpace";
    const string IoStyleKey = "Style";
    const string IoRadius0Key = "Radius0";
    const string IoRadius1Key = "Radius1";
    const string IoFillKey = "FillColour";
    const string IoEdgeKey = "EdgeColour";
    const string IoWidthKey = "EdgeWidth";
    const string IoRotationKey = "Rotation";

    /// <summary>
    /// ParseString starts from these values, so any key missing from the text keeps its default
    /// here.
    /// </summary>
    public SymbolDisplay()
    {
      WorldSpace = false;
      Style = SymbolStyle.图钉;
      PrimaryRadius = 20;
      SecondaryRadius = 10;
      FillColour = Color.DeepPink;
      EdgeColour = Color.DarkMagenta;
      EdgeWidth = 2.0f;
      Rotation = 0;
    }
    public string TypeName { get { return "Symbol Display"; } }
    public string TypeDescription { get { return "可视符号的显示属性。"; } }

    #region 属性
    /// <summary>
    /// Only the primary radius must be strictly positive; the secondary radius, rotation and edge
    /// width only need to be finite.
    /// </summary>
    public bool IsValid
    {
      get
      {
        #region 检查数值

        if (PrimaryRadius <= 0) return false;
        if (float.IsNaN(PrimaryRadius)) return false;
        if (float.IsInfinity(PrimaryRadius)) return false;

        if (float.IsNaN(SecondaryRadius)) return false;
        if (float.IsInfinity(SecondaryRadius)) return false;

        if (float.IsNaN(Rotation)) return false;
        if (float.IsInfinity(Rotation)) return false;

        if (float.IsNaN(EdgeWidth)) return false;
        if (float.IsInfinity(EdgeWidth)) return false;

        #endregion

        return true;
      }
    }
    /// <summary>
    /// Runs the same checks in the same order as IsValid and returns the first failing reason, or
    /// null when valid; the two must stay in sync.
    /// </summary>
    public string IsValidWhyNot
    {
      get
      {
        #region 检查数值

        // NaN fails the <= 0 comparison, so it falls through to the NaN test below.
        if (PrimaryRadius <= 0) return "主半径不是严格正数。";
        if (float.IsNaN(PrimaryRadius)) return "主半径是无效数值。";
        if (float.IsInfinity(PrimaryRadius)) return "主半径是正无穷。";

        if (float.IsNaN(SecondaryRadius)) return "次半径是无效数值。";
        if (float.IsInfinity(SecondaryRadius)) return "次半径是正无穷。";

        if (float.IsNaN(Rotation)) return "旋转角度是无效数值。";
        if (float.IsInfinity(Rotation)) return "旋转角度是正无穷。";

        if (float.IsNaN(EdgeWidth)) return "边宽是无效数值。";
        if (float.IsInfinity(EdgeWidth)) return "边宽是正无穷。";

        #endregion

        return null;
      }
    }
    public bool WorldSpace { get; set; }

    public SymbolStyle Style { get; set; }

    public float PrimaryRadius { get; set; }

    public float SecondaryRadius { get; set; }

    public Color FillColour { get; set; }

    public Color EdgeColour { get; set; }

    public float EdgeWidth { get; set; }

    /// <summary>
    /// Stored in radians; ParseString converts degrees in and ToString converts them back out.
    /// </summary>
    public float Rotation { get; set; }
    #endregion

    /// <summary>
    /// Validate a symbol display string.
    /// </summary>
    /// <param name="text">Unvalidated display string.</param>
    /// <param name="symbol">Parsed symbol.</param>
    /// <returns>True on success, false on error.</returns>
    public static bool ParseString(string text, out SymbolDisplay symbol)
    {
      // symbol is never null, even on failure; blank text returns defaults with false.
      symbol = new SymbolDisplay();
      if (string.IsNullOrWhiteSpace(text)) return false;

      bool success = true;
      // Each item applies on its own: a bad item sets success to false but later items still
      // apply, so a partly parsed symbol can come back with false. A repeated key overwrites the
      // earlier one.
      foreach (string substr in text.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
      {
        // The world-space flag has no value; any item containing the word sets it, before the
        // key:value split.
        if (substr.ToUpperInvariant().Contains("WORLDSPACE") || substr.Contains("世界空间"))
        {
          symbol.WorldSpace = true;
          continue;
        }

        // Exactly one colon is required: "size:12" parses, while "fill:#a:b" fails.
        string[] pair = substr.Split(new char[] { ':' });
        if (pair.Length != 2)
        {
          success = false;
          continue;
        }

        string key = pair[0].Trim().ToUpperInvariant();
        // The value is upper-cased, so style names are matched case-insensitively and colours rely
        // on FromHtml accepting upper-case input.
        string val = pair[1].Trim().ToUpperInvariant();

        #region 样式
        if (key == "STYLE" || key == "样式")
        {
          bool found = false;
          // Accepts either the display form from GrasshopperStyleName or the raw enum name.
          foreach (SymbolStyle m in Enum.GetValues(typeof(SymbolStyle)).Cast<SymbolStyle>())
          {
            if (!string.Equals(GrasshopperStyleName(m), val, StringComparison.OrdinalIgnoreCase) &&
                !string.Equals(m.ToString(), val, StringComparison.OrdinalIgnoreCase))
              continue;

            symbol.Style = m;
            found = true;
            break;
          }
          if (!found) success = false;
          continue;
        }
        #endregion
        #region 描边宽度
        if (key == "STROKE" || key == "描边")
        {
          float fval;
          if (float.TryParse(val, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out fval))
            symbol.EdgeWidth = fval;
          else
            success = false;
          continue;
        }
        #endregion
        #region 描边颜色
        if (key == "EDGE" || key == "边")
        {
          try
          {
            // FromHtml accepts hex such as #FF00FF or a named colour; on an exception the previous
            // colour is kept and the parse reports failure.
            symbol.EdgeColour = ColorTranslator.FromHtml(val);
          }
          catch (Exception)
          {
            success = false;
          }
          continue;
        }
        #endregion
        #region 旋转角度
        if (key == "ANGLE" || key == "角度")
        {
          float fval;
          // The degree sign is stripped: "角度:90°" stores about 1.5708 radians.
          if (float.TryParse(val.Replace("°", string.Empty), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out fval))
            symbol.Rotation = (float)RhinoMath.ToRadians(fval);
          else
            success = false;
          continue;
        }
        #endregion
        #region 符号尺寸
        if (key == "SIZE" || key == "尺寸")
        {
          float fval;
          if (float.TryParse(val, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out fval))
            symbol.PrimaryRadius = fval;
          else
            success = false;
          continue;
        }
        #endregion
        #region 镂空尺寸
        if (key == "HOLE" || key == "孔洞")
        {
          float fval;
          if (float.TryParse(val, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out fval))
            symbol.SecondaryRadius = fval;
          else
            success = false;
          continue;
        }
        #endregion
        #region 填充颜色
        if (key == "FILL" || key == "填充")
        {
          try
          {
            symbol.FillColour = ColorTranslator.FromHtml(val);
          }
          catch (Exception)
          {
            success = false;
          }
          continue;
        }
        #endregion

        // Any unrecognised key makes the whole parse report failure.
        success = false;
      }
      return success;
    }
    /// <summary>
    /// Outputs a "human readable" version of this instance.
    /// </summary>
    /// <returns>A formatted string.</returns>
    public override string ToString()
    {
      // Keys match ParseString's keys, so the output parses back, but values are rounded: one
      // decimal in screen space, three in world space, so 12.34 reads back as 12.3. A zero hole
      // and a zero rotation are omitted.
      List<string> items = new List<string>();
      items.Add("样式:" + GrasshopperStyleName(Style));
      if (WorldSpace)
      {
        items.Add("世界空间");
        items.Add(string.Format(System.Globalization.CultureInfo.InvariantCulture, "尺寸:{0:0.###}", PrimaryRadius));
        if (!SecondaryRadius.Equals(0))
          items.Add(string.Format(System.Globalization.CultureInfo.InvariantCulture, "孔洞:{0:0.###}", SecondaryRadius));

        items.Add(string.Format(System.Globalization.CultureInfo.InvariantCulture, "描边:{0:0.###}", EdgeWidth));
      }
      else
      {
        items.Add(string.Format(System.Globalization.CultureInfo.InvariantCulture, "尺寸:{0:0.#}", PrimaryRadius));
        if (!SecondaryRadius.Equals(0))
          items.Add(string.Format(System.Globalization.CultureInfo.InvariantCulture, "孔洞:{0:0.#}", SecondaryRadius));

        items.Add(string.Format(System.Globalization.CultureInfo.InvariantCulture, "描边:{0:0.#}", EdgeWidth));
      }
      if (!Rotation.Equals(0))
        items.Add(string.Format(System.Globalization.CultureInfo.InvariantCulture, "角度:{0:0.#}°", RhinoMath.ToDegrees(Rotation)));

      items.Add(string.Format("填充:{0}", ColorTranslator.ToHtml(FillColour)));
      items.Add(string.Format("边:{0}", ColorTranslator.ToHtml(EdgeColour)));

      return string.Join(", ", items);
    }

    /// <summary>
    /// Turns "正方形_空心" into "正方形 (空心)"; names without an underscore are returned unchanged.
    /// </summary>
    public static string GrasshopperStyleName(SymbolStyle style)
    {
      string s = style.ToString();
      if (s.Contains("_"))
      {
        s = s.Replace("_", " (");
        s += ")";
      }
      return s;
    }

    #region IGH_Goo
    /// <summary>
    /// Copies each property; all are value types, so the copy is independent.
    /// </summary>
    public IGH_Goo Duplicate()
    {
      return new SymbolDisplay()
      {
        Style = Style,
        WorldSpace = WorldSpace,
        PrimaryRadius = PrimaryRadius,
        SecondaryRadius = SecondaryRadius,
        FillColour = FillColour,
        EdgeColour = EdgeColour,
        EdgeWidth = EdgeWidth,
        Rotation = Rotation
      };
    }

    /// <summary>
    /// Accepts only string and GH_String, matched by type GUID. Values are copied only when the
    /// whole parse succeeds, so a failed parse leaves this instance unchanged.
    /// </summary>
    public bool CastFrom(object source)
    {
      #region string
      Type type = source.GetType();
      if (type.GUID == GH_TypeLib.id_string ||
          type.GUID == GH_TypeLib.id_gh_string)
      {
        SymbolDisplay v;
        if (ParseString(source.ToString(), out v))
        {
          Style = v.Style;
          WorldSpace = v.WorldSpace;
          PrimaryRadius = v.PrimaryRadius;
          SecondaryRadius = v.SecondaryRadius;
          EdgeWidth = v.EdgeWidth;
          EdgeColour = v.EdgeColour;
          FillColour = v.FillColour;
          Rotation = v.Rotation;
          return true;
        }
      }
      #endregion

      #region 错误背景
      return false;
      #endregion
    }
    /// <summary>
    /// Both string targets receive the ToString text.
    /// </summary>
    public bool CastTo<T>(out T target)
    {
      Type type = typeof(T);
      #region 字符串
      if (type.GUID == GH_TypeLib.id_string)
      {
        target = (T)(object)ToString();
        return true;
      }
      if (type.GUID == GH_TypeLib.id_gh_string)
      {
        target = (T)(object)new GH_String(ToString());
        return true;
      }
      #endregion

      #region 错误背景
      target = default(T);
      return false;
      #endregion
    }

    public object ScriptVariable() { return ToString(); }
    public IGH_GooProxy EmitProxy() { return null; }
    #endregion

    #region Icomparable
    /// <summary>
    /// Compares world space, rotation, primary radius, secondary radius, fill ARGB, edge ARGB, edge
    /// width and then style; it returns 0 only when all are equal.
    /// </summary>
    public int CompareTo(SymbolDisplay other)
    {
      int rc;

      rc = WorldSpace.CompareTo(other.WorldSpace);
      if (rc != 0) return rc;

      rc = Rotation.CompareTo(other.Rotation);
      if (rc != 0) return rc;

      rc = PrimaryRadius.CompareTo(other.PrimaryRadius);
      if (rc != 0) return rc;

      rc = SecondaryRadius.CompareTo(other.SecondaryRadius);
      if (rc != 0) return rc;

      rc = FillColour.ToArgb().CompareTo(other.FillColour.ToArgb());
      if (rc != 0) return rc;

      rc = EdgeColour.ToArgb().CompareTo(other.EdgeColour.ToArgb());
      if (rc != 0) return rc;

      rc = EdgeWidth.CompareTo(other.EdgeWidth);
      if (rc != 0) return rc;

      rc = Style.CompareTo(other.Style);
      if (rc != 0) return rc;

      return 0;
    }
    #endregion

    #region IO
    /// <summary>
    /// Writes every property; Read expects all of these keys.
    /// </summary>
    public bool Write(GH_IO.Serialization.GH_IWriter writer)
    {
      writer.SetBoolean(IoSpaceKey, WorldSpace);
      writer.SetInt32(IoStyleKey, (int)Style);

      writer.SetSingle(IoRotationKey, Rotation);
      writer.SetSingle(IoRadius0Key, PrimaryRadius);
      writer.SetSingle(IoRadius1Key, SecondaryRadius);

      writer.SetSingle(IoWidthKey, EdgeWidth);

      writer.SetDrawingColor(IoEdgeKey, EdgeColour);
      writer.SetDrawingColor(IoFillKey, FillColour);

      return true;
    }
    /// <summary>
    /// A missing key or read error returns false, but properties read before the failure have
    /// already changed.
    /// </summary>
    public bool Read(GH_IO.Serialization.GH_IReader reader)
    {
      try
      {
        WorldSpace = reader.GetBoolean(IoSpaceKey);
        Style = (SymbolStyle)reader.GetInt32(IoStyleKey);
        PrimaryRadius = reader.GetSingle(IoRadius0Key);
        SecondaryRadius = reader.GetSingle(IoRadius1Key);

        Rotation = reader.GetSingle(IoRotationKey);
        EdgeWidth = reader.GetSingle(IoWidthKey);

        EdgeColour = reader.GetDrawingColor(IoEdgeKey);
        FillColour = reader.GetDrawingColor(IoFillKey);
        return true;
      }
      catch (Exception)
      {
        return false;
      }
    }
    #endregion
  }
  /// <summary>
  /// Persistent parameter carrying SymbolDisplay values; both prompts cancel, so values come from
  /// wires or stored data.
  /// </summary>
  public class Parameter_SymbolDisplayProperties : GH_PersistentParam<SymbolDisplay>
  {
    public Parameter_SymbolDisplayProperties()
      : base("符号显示", "SymDis", "符号显示属性", "Params", "Primitive")
    {
    }
    public Parameter_SymbolDisplayProperties(GH_InstanceDescription nTag)
      : base(nTag)
    {
    }

    public Parameter_SymbolDisplayProperties(string name, string nickname, string description, string category, string subcategory)
      : base(name, nickname, description, category, subcategory)
    {
    }

    protected override Bitmap Icon
    {
      get { return Resources.Param_SymbolDisplay_24x24; }
    }
    public override Guid ComponentGuid
    {
      get { return new Guid("{2BCD153C-C964-4199-B8E4-4A19DFD34967}"); }
    }
    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.hidden; }
    }

    protected override SymbolDisplay InstantiateT()
    {
      return new SymbolDisplay();
    }

    protected override GH_GetterResult Prompt_Singular(ref SymbolDisplay value)
    {
      return GH_GetterResult.cancel;
    }

    protected override GH_GetterResult Prompt_Plural(ref List<SymbolDisplay> values)
    {
      return GH_GetterResult.cancel;
    }

    protected override ToolStripMenuItem Menu_CustomMultiValueItem()
    {
      return null;
    }
  }
  /// <summary>
  /// Builds a screen-space SymbolDisplay from a style integer, a size, an angle and a colour,
  /// deriving the hole size, edge colour and edge width.
  /// </summary>
  public class Component_CreateSimplePointShaderDisplay : GH_Component
  {
    /// <summary>
    /// Set before each solve from the angle input's degree setting, so SolveInstance knows whether
    /// to convert.
    /// </summary>
    bool _degrees;

    public Component_CreateSimplePointShaderDisplay()
      : base("符号(简单)", "SymSim", "简单符号显示属性", "显示", "Preview")
    { }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddIntegerParameter("样式", "X", "符号样式", GH_ParamAccess.item, 13);
      pManager.AddNumberParameter("尺寸", "S", "第一半径或外尺寸", GH_ParamAccess.item, 12);
      pManager.AddAngleParameter("旋转", "R", "旋转角度", GH_ParamAccess.item, 0);
      pManager.AddColourParameter("色彩", "C", "主色", GH_ParamAccess.item, Color.HotPink);

      AssignStylePresets(pManager[0] as Param_Integer);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddParameter(new Parameter_SymbolDisplayProperties(), "符号显示", "D", "符号显示属性", GH_ParamAccess.item);
    }

    /// <summary>
    /// The SortedList orders the styles by display name, so the integer input lists them
    /// alphabetically with their enum values.
    /// </summary>
    internal static void AssignStylePresets(Param_Integer param)
    {
      SortedList<string, int> presets = new SortedList<string, int>();
      foreach (var m in Enum.GetValues(typeof(SymbolStyle)).Cast<SymbolStyle>())
        presets.Add(SymbolDisplay.GrasshopperStyleName(m), (int)m);
      for (int i = 0; i < presets.Count; ++i)
        param.AddNamedValue(presets.Keys[i], presets.Values[i]);
    }

    protected override void BeforeSolveInstance()
    {
      // Input 2 is the angle parameter registered above; its UseDegrees flag decides whether
      // SolveInstance converts the angle.
      _degrees = (Params.Input[2] as Param_Number).UseDegrees;
    }
    protected override void SolveInstance(IGH_DataAccess DA)
    {
      int type = -1;
      double size = 0;
      double angle = 0;
      Color c = Color.Empty;

      if (!DA.GetData(0, ref type)) return;
      if (!DA.GetData(1, ref size)) return;
      if (!DA.GetData(2, ref angle)) return;
      if (!DA.GetData(3, ref c)) return;

      // A non-positive size produces no output and no message for this iteration.
      if (size <= 0) return;

      if (_degrees)
        angle = RhinoMath.ToRadians(angle);

      // An undefined integer reports an error, but the solve continues with this default style.
      SymbolStyle style = SymbolStyle.图钉;
      try
      {
        if (!Enum.IsDefined(typeof(SymbolStyle), type))
          throw new ArgumentOutOfRangeException("type");
        style = (SymbolStyle)type;
      }
      catch (Exception)
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "无有效的符号样式");
      }

      double r1 = 0;
      // The edge width is a tenth of the size, at least 1: size 12 gives 1.2 and size 5 gives 1.
      double width = Math.Max(1.0, size * 0.1);

      // Only the hollow square, hollow circle and pin styles get a hole of half the size (12 gives
      // 6); other styles keep 0.
      switch (style)
      {
        case SymbolStyle.正方形_空心:
        case SymbolStyle.圆形_空心:
        case SymbolStyle.图钉:
          r1 = size * 0.5;
          break;
      }

      // The edge colour is derived from the fill colour by GH_GraphicsUtil.ScaleColour with factor
      // 0.5.
      SymbolDisplay display = new SymbolDisplay()
      {
        WorldSpace = false,
        Style = style,

        PrimaryRadius = (float)size,
        SecondaryRadius = (float)r1,
        FillColour = c,
        EdgeColour = GH_GraphicsUtil.ScaleColour(c, 0.5),
        EdgeWidth = (float)width,
        Rotation = (float)angle
      };

      DA.SetData(0, display);
    }

    public override Guid ComponentGuid { get { return new Guid("{79747717-1874-4C34-B790-FAEF53B50569}"); } }
    protected override Bitmap Icon { get { return Resources.SimpleSymbol_24x24; } }
    public override GH_Exposure Exposure { get { return GH_Exposure.tertiary | GH_Exposure.obscure; } }
  }
}
