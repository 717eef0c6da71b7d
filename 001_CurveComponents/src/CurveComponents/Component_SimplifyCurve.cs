using System;
using System.Linq;

using Rhino.Geometry;
using Grasshopper.Kernel;

namespace CurveComponents
{
  /// <summary>
  /// Simplifies a curve using all simplify options and reports whether anything changed.
  /// </summary>
  public class Component_SimplifyCurve : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the Component_SimplifyCurve class.
    /// </summary>
    public Component_SimplifyCurve()
      : base("简化曲线", "Simplify",
          "简化曲线。",
          "曲线", "Util")
    {
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "要简化的曲线", GH_ParamAccess.item);
      pManager.AddNumberParameter("公差", "t", "(可选)偏差公差(若忽略，则使用当前文档公差)", GH_ParamAccess.item);
      pManager.AddNumberParameter("角度公差", "a", "(可选)角度公差(若忽略，则使用当前文档公差)", GH_ParamAccess.item);

      pManager[1].Optional = true;
      pManager[2].Optional = true;
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "已简化曲线", GH_ParamAccess.item);
      pManager.AddBooleanParameter("已简化", "S", "True为曲线通过任何方式被修改", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      // Input 
      Curve crv = null;
      if (!DA.GetData(0, ref crv)) return;

      // The document tolerances are loaded before the reads so that they remain in effect when the
      // optional inputs are empty.
      double dTolerance = DocumentTolerance();
      DA.GetData(1, ref dTolerance);
      double dAngleTolerance = DocumentAngleTolerance();
      DA.GetData(2, ref dAngleTolerance);

      // Compute
      Curve simple = crv.Simplify(
        CurveSimplifyOptions.All,
        dTolerance, dAngleTolerance);

      // A null result is treated as "nothing to simplify": the input curve is passed through and S
      // is false, so downstream always receives a curve.
      if (simple == null)
      {
        DA.SetData(0, crv);
        DA.SetData(1, false); // No modification
        return;
      }

      // Output
      DA.SetData(0, simple);
      DA.SetData(1, true); // Modified
    }

    /// <summary>
    /// Provides an Icon for every component that will be visible in the User Interface.
    /// Icons need to be 24x24 pixels.
    /// </summary>
    protected override System.Drawing.Bitmap Icon
    {
      get { return Properties.Resources.SimplifyCurve_24x24; }
    }

    /// <summary>
    /// Gets the unique ID for this component. Do not change this ID after release.
    /// </summary>
    public override Guid ComponentGuid
    {
      get { return new Guid("{922DC7E5-0F0E-4c21-AE4B-F6A8654E63F6}"); }
    }

    /// <summary>
    /// Gets the exposure for this component.
    /// </summary>
    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.tertiary | GH_Exposure.hidden; }
    }
  }
}
