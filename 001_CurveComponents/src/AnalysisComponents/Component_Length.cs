/*
 * Outputs the full length of one curve per solve, and raises a warning instead of an output when
 * the length cannot be computed.
 */
using System;
using Grasshopper.Kernel;
using Rhino;
using Rhino.Geometry;
using Rhino.Runtime;
using CurveComponents.Properties;

namespace AnalysisComponents
{
  /// <summary>
  /// <para>This tool computes the length of a curve.</para>
  /// </summary>
  public class Component_Length : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the Component_Length class.
    /// </summary>
    public Component_Length() : base("长度", "Len", "测量曲线的长度。", "曲线", "Analysis") { }

    protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "要测量的曲线", GH_ParamAccess.item);
    }

    protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
    {
      pManager.AddNumberParameter("长度", "L", "曲线长度", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Curve c = null;
      // A missing or null curve ends the solve silently and leaves L empty.
      if (!DA.GetData(0, ref c))
        return;

      // IsValidDouble rejects RhinoMath.UnsetValue, NaN and infinities, so a result of that kind
      // becomes a warning and L gets no value for this item.
      double l = c.GetLength();
      if (RhinoMath.IsValidDouble(l))
        DA.SetData(0, l);
      else
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "计算曲线几何体的长度失败");
    }

    public override GH_Exposure Exposure
    {
        get { return GH_Exposure.quarternary; }
    }

    public override Guid ComponentGuid
    {
        get { return new Guid("{C75B62FA-0A33-4da7-A5BD-03FD0068FD93}"); }
    }

    protected override System.Drawing.Bitmap Icon
    {
        get
        {
            return Resources.CurveLength_24x24;
        }
    }
  }
}
