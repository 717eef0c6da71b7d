/*
 * Defines a Grasshopper parameter for twisted boxes that supports interactive input, viewport
 * preview and baking. Prompt_Singular collects eight corners by running a new GH_TwistedBoxGetter
 * for each corner, passing along the corners gathered so far. Prompt_Plural repeats that,
 * previewing each finished box as a Brep until the user cancels. Preview and bake walk every
 * branch of the data tree and skip null items.
 */
using System;
using System.Collections.Generic;
using Rhino;
using Rhino.Collections;
using Rhino.Display;
using Rhino.DocObjects;
using Rhino.Geometry;
using Rhino.Input;
using Rhino.Input.Custom;
using Grasshopper.Kernel;

namespace SquishyXMorphs
{
  public class Parameter_TwistedBox : GH_PersistentGeometryParam<GH_TwistedBox>, IGH_PreviewObject, IGH_BakeAwareObject
  {
    private bool m_hidden;
    public Parameter_TwistedBox()
      : base(new GH_InstanceDescription("扭曲方盒", "TBox", "包含一组扭曲方盒", "参数", "几何体") )
    {
    }

    public override Guid ComponentGuid {
      get { return new Guid("{6DB039C4-CAD1-4549-BD45-E31CB0F71692}"); }
    }

    public override GH_Exposure Exposure {
      get {
        return GH_Exposure.tertiary | GH_Exposure.obscure;
      }
    }

    protected override System.Drawing.Bitmap Icon {
      get {
        return XformComponents.Properties.Resources.TwistedBoxParam_24x24;
      }
    }

    /// <summary>
    /// Corners picked before an early exit are discarded. Enter yields cancel, and any other
    /// non-point result, such as Escape, yields accept without touching value.
    /// </summary>
    protected override GH_GetterResult Prompt_Singular(ref GH_TwistedBox value)
    {
        Point3dList pts = new Point3dList();
        GH_TwistedBoxGetter g;
        
        do
        {
            g = new GH_TwistedBoxGetter(pts);
            GetResult rc = g.Get();

            if (rc == GetResult.Point)
                pts = g.Points; 
            else if (rc == GetResult.Nothing)
                return GH_GetterResult.cancel;
            else
                return GH_GetterResult.accept;

        }
        while (pts.Count < 8);

        // An existing box is updated in place rather than replaced.
        if (value == null)
        {
          value = new GH_TwistedBox(pts);
        }
        else
        {
          value.Set(pts);
        }

        return GH_GetterResult.success;
    }

    /// <summary>
    /// A box that was cancelled part-way ends the sequence. An accept from any single prompt
    /// returns at once and leaves values unchanged.
    /// </summary>
    protected override GH_GetterResult Prompt_Plural(ref List<GH_TwistedBox> values)
    {
      List<GH_TwistedBox> list = new List<GH_TwistedBox>();
      GH_PreviewUtil vals = new GH_PreviewUtil();
      try
      {
        bool flag = false;
        do
        {
          GH_TwistedBox box = null;
          GH_GetterResult result = Prompt_Singular(ref box);
          switch (result)
          {
            case GH_GetterResult.success:
              {
                // Completed boxes are shown as Breps so earlier picks stay visible while later
                // ones are entered.
                vals.AddBrep(box.ToBRep());
                list.Add(box);
                break;
              }
            case GH_GetterResult.accept:
              {
                return GH_GetterResult.accept;
              }
            case GH_GetterResult.cancel:
              {
                flag = true;
                break;
              }
          }
        }
        while (!flag);
        // When no box was finished, values is left untouched.
        if (list.Count == 0)
        {
          return GH_GetterResult.accept;
        }
        // The caller's list is replaced only after at least one box succeeded.
        values.Clear();
        values.AddRange(list);
        return GH_GetterResult.success;
      }
      finally
      {
        // The preview is cleared and disposed on every exit path, including the early accept
        // return.
        vals.Clear();
        vals.Dispose();
        vals = null;
      }
    }

    protected override string HtmlHelp_Source()
    {
      Grasshopper.GUI.HTML.GH_HtmlFormatter gH_HtmlFormatter = new Grasshopper.GUI.HTML.GH_HtmlFormatter(this)
      {
        Title = "扭曲方盒(Twisted Box)参数",
        Description = "表示一列扭曲方盒。扭曲方盒主要用于畸变(变形)电池,它们定义非欧空间。<BR><BR>" + Environment.NewLine + "扭曲方盒参数能够存储存储持久性数据。你可以通过参数菜单设置内化数据来永久记录。",
        ContactURI = "https://forum.example/"
      };
      gH_HtmlFormatter.AddRemark("扭曲方盒由八个角坐标定义。当两个或更多的角(几乎)重合时,此方盒将变得退化,且拓扑会丢失数个顶点、边缘，且有时甚至是面。<BR>" + Environment.NewLine + "退化的方盒没有本质上的失效，但记住大多数的畸变规范都不能正确处理它们。", Grasshopper.GUI.HTML.GH_HtmlFormatterPalette.Black, Grasshopper.GUI.HTML.GH_HtmlFormatterPalette.Red);
      gH_HtmlFormatter.AddRemark("当扭曲方盒被变换或畸变时，操作仅影响角坐标。若要使方盒(边和面)的实际几何体畸变，则必须先将方盒转换为Brep或网格。", Grasshopper.GUI.HTML.GH_HtmlFormatterPalette.Black, Grasshopper.GUI.HTML.GH_HtmlFormatterPalette.Red);
      gH_HtmlFormatter.AddRemark("扭曲方盒参数接受多种格式的数据。当面对任何类型的非方盒几何体时，该几何体的世界边界框将被用于实例化新的扭曲方盒。", Grasshopper.GUI.HTML.GH_HtmlFormatterPalette.Black, Grasshopper.GUI.HTML.GH_HtmlFormatterPalette.Red);
      gH_HtmlFormatter.AddRemark("若面临不可塑造的数据，该参数将包含每个失败转换的错误消息", Grasshopper.GUI.HTML.GH_HtmlFormatterPalette.Black, Grasshopper.GUI.HTML.GH_HtmlFormatterPalette.Red);

        return gH_HtmlFormatter.HtmlFormat();
    }

    public bool Hidden {
      set {
        m_hidden = value;
      }
      get {
        return m_hidden;
      }
    }
      
    public BoundingBox ClippingBox {
      get {
        // Starts empty, so a parameter with no non-null boxes reports an empty box.
        BoundingBox result = BoundingBox.Empty;
        for (int i = 0; i < m_data.PathCount; i++)
        {
          for (int j = 0; j < m_data.Branches[i].Count; j++)
          {
            if (!(m_data.get_DataList(i)[j] == null))
            {
              result.Union(m_data.get_DataList(i)[j].ClippingBox);
            }
          }
        }
        return result;
      }
    }

    public void DrawViewportMeshes(IGH_PreviewArgs args) { } 

    public void DrawViewportWires(IGH_PreviewArgs args)
    {
      GH_PreviewWireArgs wireArgs = null;
      // Uses the selected wire colour when the top-level object is selected, and the normal wire
      // colour otherwise.
      wireArgs = ((!base.Attributes.GetTopLevel.Selected) ? new GH_PreviewWireArgs(args.Viewport, args.Display, args.WireColour, args.DefaultCurveThickness) : new GH_PreviewWireArgs(args.Viewport, args.Display, args.WireColour_Selected, args.DefaultCurveThickness));
      for (int i = 0; i < m_data.PathCount; i++)
      {
        for (int j = 0; j < m_data.Branches[i].Count; j++)
        {
          if (!(m_data.get_DataList(i)[j] == null))
          {
            m_data.get_DataList(i)[j].DrawViewportWires(wireArgs);
          }
        }
      }
    }
    public bool IsPreviewCapable {
        get { return true; }
    }

    public void BakeGeometry(RhinoDoc doc, List<Guid> obj_ids)
    {
        ObjectAttributes att = doc.CreateDefaultAttributes();
        // This overload bakes with the document's default attributes.
        BakeGeometry(doc, att, obj_ids);
    }

    public void BakeGeometry(RhinoDoc doc, ObjectAttributes att, List<Guid> obj_ids)
    {
        foreach (List<GH_TwistedBox> boxlist in this.m_data.Branches)
        {
            foreach (GH_TwistedBox box in boxlist)
            {
                Guid rc;
                // An id is recorded only when the box is non-null and its own bake reports
                // success.
                if (box != null && box.BakeGeometry(doc, att, out rc))
                    obj_ids.Add(rc);
            }

        }
    }

    public bool IsBakeCapable {
        // Reports bake capability whenever the data tree holds anything, even if every item is
        // null.
        get { return !m_data.IsEmpty; }
    }
    }
}
