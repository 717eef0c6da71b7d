/*
 * Collects dimension annotations built from Grasshopper inputs and shows them in the Rhino
 * viewport or bakes them into the document, without producing any output data. Each concrete
 * component reads its inputs in SolveInstance and, if every input arrives, builds one IDimension
 * and appends it to the shared _dims list of the abstract base. The base clears that list in
 * ClearData before a new solution. After the last iteration it merges every dimension's bounding
 * box into _box, which widens the preview clipping box. Drawing and baking then walk the same
 * list, so whatever the last solution left in _dims is what is previewed and baked.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino;
using Rhino.DocObjects;
using Rhino.Geometry;

namespace DimensionComponents
{
  /// <summary>
  /// 尺寸标注的抽像基础组建
  /// </summary>
  public abstract class Component_AbstractDimension : GH_Component
  {
    /// <summary>
    /// Union of the bounding boxes of every dimension in _dims; it is reset to empty on ClearData
    /// and rebuilt in AfterSolveInstance, so it stays empty while no dimension exists.
    /// </summary>
    private BoundingBox _box;

    /// <summary>
    /// Filled only by the subclasses' SolveInstance, at most one entry per iteration; it
    /// accumulates across all iterations of a solution and is read by the clipping, drawing and
    /// baking overrides below.
    /// </summary>
    internal readonly List<IDimension> _dims = new List<IDimension>();

    /// <summary>
    /// Every subclass lands in the same "Display" tab, "Dimensions" panel; only the name, nickname
    /// and description differ.
    /// </summary>
    protected Component_AbstractDimension(string name, string nickname, string description) : base(name, nickname, description, "Display", "Dimensions") { }

    /// <summary>
    /// No output parameters: dimensions leave the component only through viewport preview and
    /// baking.
    /// </summary>
    protected override void RegisterOutputParams(GH_OutputParamManager pManager) { }

    public override GH_Exposure Exposure => GH_Exposure.secondary;

    /// <summary>
    /// Runs before a new solution, so clearing both fields here keeps dimensions from the previous
    /// solution from being drawn, baked or counted in the clipping box twice.
    /// </summary>
    public override void ClearData()
    {
      base.ClearData();
      _box = BoundingBox.Empty;
      _dims.Clear();
    }

    /// <summary>
    /// Runs once after all iterations, so the box covers every dimension added in this solution
    /// rather than only the last one.
    /// </summary>
    protected override void AfterSolveInstance()
    {
      // Starting from BoundingBox.Empty lets the first Union take the first dimension's box as is;
      // with no dimensions the box stays empty and adds nothing to the clipping box.
      _box = BoundingBox.Empty;

      foreach (var dim in _dims)
      {
        _box.Union(dim.BoundingBox);
      }
    }

    /// <summary>
    /// The base clipping box covers only the component's own preview geometry, so _box is merged in
    /// to keep dimensions outside it from being cut off by the viewport's clipping planes.
    /// </summary>
    public override BoundingBox ClippingBox
    {
      get
      {
        var box = base.ClippingBox;
        box.Union(_box);
        return box;
      }
    }

    public override void DrawViewportWires(IGH_PreviewArgs args)
    {
      base.DrawViewportWires(args);

      // One colour is used for all dimensions of this component: the normal wire colour, or the
      // selection colour while the component is selected.
      var color = args.WireColour;

      if (Attributes.Selected)
      {
        color = args.WireColour_Selected;
      }

      foreach (var dim in _dims)
      {
        dim.Draw(args.Display, args.Viewport, color);
      }
    }

    public override void BakeGeometry(RhinoDoc doc, ObjectAttributes att, List<Guid> obj_ids)
    {
      // A null attribute set is replaced by the document's defaults before use, so the base bake
      // and every dimension receive the same non-null attributes.
      if (att == null)
      {
        att = doc.CreateDefaultAttributes();
      }

      base.BakeGeometry(doc, att, obj_ids);

      foreach (var dim in _dims)
      {
        // A dimension that reports failure contributes no id; only successfully baked objects are
        // returned to the caller in obj_ids.
        if (dim.BakeGeometry(doc, att, out var guid))
        {
          obj_ids.Add(guid);
        }
      }
    }
  }

  /// <summary>
  /// 指示标注，用于显示指向特定点的标注
  /// </summary>
  public class Component_MarkerDimension : Component_AbstractDimension
  {
    public Component_MarkerDimension() : base("指示标注", "MarkDim", "在点处创建文本注释。") { }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddLineParameter("直线", "L", "标注基准直线", GH_ParamAccess.item);
      // The default text is passed unchanged to MarkerDimension, which is where any format
      // placeholders in it are filled in.
      pManager.AddTextParameter("文本", "T", "标注文本", GH_ParamAccess.item, "Z={2:0.0}");
      pManager.AddNumberParameter("尺寸", "S", "标注尺寸", GH_ParamAccess.item, 1.0);

      // Hides the preview of the guide line input so only the dimension itself is drawn.
      pManager.HideParameter(0);
    }

    protected override Bitmap Icon => CurveComponents.Properties.Resources.DimensionMarker_24x24;

    public override Guid ComponentGuid => new Guid("{C5208969-16F9-48AF-8A86-E500C033FB76}");

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      var line = Line.Unset;
      var text = default(string);
      var size = double.NaN;

      // GetData returns false when an input has no value; any missing input ends this iteration
      // before a dimension is built, so nothing is added to _dims.
      if (!DA.GetData(0, ref line)) return;
      if (!DA.GetData(1, ref text)) return;
      if (!DA.GetData(2, ref size)) return;

      var dim = new MarkerDimension(line, text, size);

      _dims.Add(dim);
    }
  }

  /// <summary>
  /// 通过直线创建距离尺寸标注
  /// </summary>
  public class Component_LineDimension : Component_AbstractDimension
  {
    public Component_LineDimension() : base("直线标注", "LineDim", "通过直线创建距离注释。") { }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddLineParameter("直线", "L", "标注基准直线", GH_ParamAccess.item);
      // Same default pattern as the other distance components; the text is handed to LineDimension
      // as given.
      pManager.AddTextParameter("文本", "T", "标注文本", GH_ParamAccess.item, "{0:0.00}");
      pManager.AddNumberParameter("尺寸", "S", "标注尺寸", GH_ParamAccess.item, 1.0);

      pManager.HideParameter(0);
    }

    public override Guid ComponentGuid => new Guid("{D78F026A-0109-4BCC-BF91-D08475711466}");

    protected override Bitmap Icon => CurveComponents.Properties.Resources.DimensionLine_24x24;

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      var line = Line.Unset;
      var text = default(string);
      var size = double.NaN;

      // As in the marker component, one missing input skips this iteration and no dimension is
      // added.
      if (!DA.GetData(0, ref line)) return;
      if (!DA.GetData(1, ref text)) return;
      if (!DA.GetData(2, ref size)) return;

      var dim = new LineDimension(line, text, size);

      _dims.Add(dim);
    }
  }

  /// <summary>
  /// 于两点创建对齐的距离尺寸标注
  /// </summary>
  public class Component_AlignedDimension : Component_AbstractDimension
  {
    public Component_AlignedDimension() : base("对齐标注", "AlignDim", "于两点间创建距离注释。") { }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      // The plane defaults to World XY, so the two points and the offset can be given alone;
      // parameter 0 is the plane here, and it is the one hidden below.
      pManager.AddPlaneParameter("平面", "P", "标注平面", GH_ParamAccess.item, Plane.WorldXY);
      pManager.AddPointParameter("点A", "A", "第一个标注点", GH_ParamAccess.item);
      pManager.AddPointParameter("点B", "B", "第二个标注点", GH_ParamAccess.item);
      pManager.AddNumberParameter("偏移", "O", "基准直线的偏移", GH_ParamAccess.item, 1.0);
      pManager.AddTextParameter("文本", "T", "标注文本", GH_ParamAccess.item, "{0:0.00}");
      pManager.AddNumberParameter("尺寸", "S", "标注尺寸", GH_ParamAccess.item, 1.0);

      pManager.HideParameter(0);
    }

    public override Guid ComponentGuid => new Guid("{3DE3D3A0-1A1B-488C-B3D9-3FBA0FDF07A8}");

    protected override Bitmap Icon => CurveComponents.Properties.Resources.DimensionAligned_24x24;

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      var plane = Plane.Unset;
      var ptA = Point3d.Unset;
      var ptB = Point3d.Unset;
      var offset = double.NaN;
      var text = default(string);
      var size = double.NaN;

      if (!DA.GetData(0, ref plane)) return;
      if (!DA.GetData(1, ref ptA)) return;
      if (!DA.GetData(2, ref ptB)) return;
      if (!DA.GetData(3, ref offset)) return;
      if (!DA.GetData(4, ref text)) return;
      if (!DA.GetData(5, ref size)) return;

      // The arguments follow the input order: plane, the two points, offset, text and size.
      var dim = new AlignedDimension(plane, ptA, ptB, offset, text, size);

      _dims.Add(dim);
    }
  }

  /// <summary>
  /// 通过两点投影所获的直线创建距离尺寸标注
  /// </summary>
  public class Component_LinearDimension : Component_AbstractDimension
  {
    public Component_LinearDimension() : base("线性标注", "LinearDim", "通过两点投影所获的直线创建距离注释。") { }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddLineParameter("直线", "L", "标注基准直线", GH_ParamAccess.item);
      pManager.AddPointParameter("点A", "A", "第一个标注点", GH_ParamAccess.item);
      pManager.AddPointParameter("点B", "B", "第二个标注点", GH_ParamAccess.item);
      pManager.AddTextParameter("文本", "T", "标注文本", GH_ParamAccess.item, "{0:0.00}");
      pManager.AddNumberParameter("尺寸", "S", "标注尺寸", GH_ParamAccess.item, 1.0);

      pManager.HideParameter(0);
    }

    public override Guid ComponentGuid => new Guid("{5018BF8D-8566-4917-A6E3-5A623BDA8079}");

    protected override Bitmap Icon => CurveComponents.Properties.Resources.DimensionLinear_24x24;

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      var line = Line.Unset;
      var ptA = Point3d.Unset;
      var ptB = Point3d.Unset;
      var text = default(string);
      var size = double.NaN;

      if (!DA.GetData(0, ref line)) return;
      if (!DA.GetData(1, ref ptA)) return;
      if (!DA.GetData(2, ref ptB)) return;
      if (!DA.GetData(3, ref text)) return;
      if (!DA.GetData(4, ref size)) return;

      // The argument order differs from the input order: the two points come first and the guide
      // line last.
      var dim = new LinearDimension(ptA, ptB, line, text, size);

      _dims.Add(dim);
    }
  }

  /// <summary>
  /// 通过多点投影所获的直线创建距离尺寸标注
  /// </summary>
  public class Component_SerialDimension : Component_AbstractDimension
  {
    public Component_SerialDimension() : base("系列标注", "SerialDim", "通过多点投影所获的直线创建距离注释。") { }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddLineParameter("直线", "L", "标注基准直线", GH_ParamAccess.item);
      pManager.AddPointParameter("点", "P", "标注点，第一个标记为零点。", GH_ParamAccess.list);
      pManager.AddTextParameter("文本", "T", "标注文本", GH_ParamAccess.item, "{0:0.00}");
      pManager.AddNumberParameter("尺寸", "S", "标注尺寸", GH_ParamAccess.item, 1.0);

      pManager.HideParameter(0);
    }

    public override Guid ComponentGuid => new Guid("{7DD42002-75BB-4F41-857F-472A140B3B28}");

    /// <summary>
    /// Adds the obscure flag on top of the base's secondary level, which changes how the component
    /// is listed in the Grasshopper ribbon.
    /// </summary>
    public override GH_Exposure Exposure => base.Exposure | GH_Exposure.obscure;

    protected override Bitmap Icon => CurveComponents.Properties.Resources.DimensionSerial_24x24;

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      var line = Line.Unset;
      var ghpts = new List<GH_Point>();
      var text = default(string);
      var size = double.NaN;

      if (!DA.GetData(0, ref line)) return;
      // List access gives the whole point list in one iteration, so one SerialDimension covers all
      // points of that list.
      if (!DA.GetDataList(1, ghpts)) return;
      if (!DA.GetData(2, ref text)) return;
      if (!DA.GetData(3, ref size)) return;

      var pts = new List<Point3d>();

      foreach (var ptA in ghpts)
      {
        // Null or invalid items are dropped, and the remaining points keep their input order, so
        // if the first item is dropped the next valid point becomes the first point passed on.
        if (ptA == null || !ptA.IsValid) continue;

        pts.Add(ptA.Value);
      }

      // If every item was dropped, the dimension is still built with an empty point list.
      var dim = new SerialDimension(line, pts, text, size);

      _dims.Add(dim);
    }
  }

  /// <summary>
  /// 于两点创建角度尺寸标注
  /// </summary>
  public class Component_AngularSimpleDimension : Component_AbstractDimension
  {
    public Component_AngularSimpleDimension() : base("角度标注", "AngleDim", "于两点间创建角度注释。") { }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddPointParameter("中心", "C", "角度中心点", GH_ParamAccess.item);
      pManager.AddPointParameter("点A", "A", "第一个角度方向的末端", GH_ParamAccess.item);
      pManager.AddPointParameter("点B", "B", "第二个角度方向的末端", GH_ParamAccess.item);
      // Defaults to false, so the smaller angle is dimensioned unless reflex is requested; the
      // flag is passed as the last constructor argument.
      pManager.AddBooleanParameter("优角", "R", "为优角度创建标注", GH_ParamAccess.item, false);
      pManager.AddTextParameter("文本", "T", "标注文本", GH_ParamAccess.item, "{0:0.0}°");
      pManager.AddNumberParameter("尺寸", "S", "标注尺寸", GH_ParamAccess.item, 1.0);
    }

    public override Guid ComponentGuid => new Guid("{FC6B519E-DF6D-4CE1-A1F4-083F1C217C14}");

    protected override Bitmap Icon => CurveComponents.Properties.Resources.DimensionAngleSimple_24x24;

    public override GH_Exposure Exposure => GH_Exposure.tertiary;

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      var center = Point3d.Unset;
      var ptA = Point3d.Unset;
      var ptB = Point3d.Unset;
      var reflex = false;
      var text = default(string);
      var size = double.NaN;

      if (!DA.GetData(0, ref center)) return;
      if (!DA.GetData(1, ref ptA)) return;
      if (!DA.GetData(2, ref ptB)) return;
      if (!DA.GetData(3, ref reflex)) return;
      if (!DA.GetData(4, ref text)) return;
      if (!DA.GetData(5, ref size)) return;

      // This AngleDimension overload takes a centre and two end points; the circle and arc
      // components below use other overloads of the same type.
      var dim = new AngleDimension(center, ptA, ptB, text, size, reflex);

      _dims.Add(dim);
    }
  }

  /// <summary>
  /// 构建基于圆和圆周点角度的角度尺寸标注
  /// </summary>
  public class Component_AngularCircleDimension : Component_AbstractDimension
  {
    public Component_AngularCircleDimension() : base("圆标注", "CircleDim", "创建投影到圆的角度注释。") { }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCircleParameter("圆", "C", "标注导引圆", GH_ParamAccess.item);
      pManager.AddPointParameter("点A", "A", "第一个角度点", GH_ParamAccess.item);
      pManager.AddPointParameter("点B", "B", "第二个角度点", GH_ParamAccess.item);
      pManager.AddTextParameter("文本", "T", "标注文本", GH_ParamAccess.item, "{0:0.0}°");
      pManager.AddNumberParameter("尺寸", "S", "标注尺寸", GH_ParamAccess.item, 1.0);
    }

    public override Guid ComponentGuid => new Guid("{7E9489E0-122D-401A-ABA8-F1DAE0217C40}");

    protected override Bitmap Icon => CurveComponents.Properties.Resources.DimensionAngleCircle_24x24;

    public override GH_Exposure Exposure => GH_Exposure.tertiary | GH_Exposure.obscure;

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      var circle = Circle.Unset;
      var ptA = Point3d.Unset;
      var ptB = Point3d.Unset;
      var text = default(string);
      var size = double.NaN;

      if (!DA.GetData(0, ref circle)) return;
      if (!DA.GetData(1, ref ptA)) return;
      if (!DA.GetData(2, ref ptB)) return;
      if (!DA.GetData(3, ref text)) return;
      if (!DA.GetData(4, ref size)) return;

      // Builds the angle dimension from the circle and the two points instead of a centre point.
      var dim = new AngleDimension(circle, ptA, ptB, text, size);

      _dims.Add(dim);
    }
  }

  /// <summary>
  /// 构建基于圆弧的角度尺寸标注
  /// </summary>
  public class Component_AngularArcDimension : Component_AbstractDimension
  {
    public Component_AngularArcDimension() : base("圆弧标注", "ArcDim", "创建一个基于圆弧的角度注释。") { }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddArcParameter("圆弧", "A", "圆弧导引", GH_ParamAccess.item);
      // The offset defaults to 2.0, unlike the 1.0 offset of the aligned component.
      pManager.AddNumberParameter("偏移", "O", "标注偏移", GH_ParamAccess.item, 2.0);
      pManager.AddTextParameter("文本", "T", "标注文本", GH_ParamAccess.item, "{0:0.0}°");
      pManager.AddNumberParameter("尺寸", "S", "标注尺寸", GH_ParamAccess.item, 1.0);
    }

    public override Guid ComponentGuid => new Guid("{1BD97813-4FEC-4453-9645-4AC920844F9D}");

    protected override Bitmap Icon => CurveComponents.Properties.Resources.DimensionAngleArc_24x24;

    public override GH_Exposure Exposure => GH_Exposure.tertiary;

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      var arc = Arc.Unset;
      var offset = double.NaN;
      var text = default(string);
      var size = double.NaN;

      if (!DA.GetData(0, ref arc)) return;
      if (!DA.GetData(1, ref offset)) return;
      if (!DA.GetData(2, ref text)) return;
      if (!DA.GetData(3, ref size)) return;

      // Only the arc, offset, text and size are needed; the angle comes from the arc itself.
      var dim = new AngleDimension(arc, offset, text, size);

      _dims.Add(dim);
    }
  }
}
