using System;

using Grasshopper.Kernel;

namespace CurveComponents
{
  /// <summary>
  /// Refits a single curve to the chosen degree within a tolerance, falling back to the curve's own
  /// degree and the document tolerance.
  /// </summary>
  public class Component_FitCurve : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the Component_FitCurve class.
    /// </summary>
    public Component_FitCurve()
      : base("拟合曲线", "Fit",
          "通过其他曲线拟合曲线。",
          "曲线", "Util")
    {
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "要拟合的曲线", GH_ParamAccess.item);
      pManager.AddIntegerParameter("阶数", "D", "(可选)曲线的阶数(若被忽略，则使用输入曲线的阶数)", GH_ParamAccess.item);
      pManager.AddNumberParameter("公差", "Ft", "拟合的公差(若忽略,则使用文档公差)", GH_ParamAccess.item);

      // Indices follow registration order: 1 is the degree and 2 is the tolerance.
      pManager[1].Optional = true;
      pManager[2].Optional = true;
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "已拟合的曲线", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Rhino.Geometry.Curve crv = null;
      if (!DA.GetData<Rhino.Geometry.Curve>(0, ref crv)) return;

      // Input
      int degree = crv.Degree;
      // The document tolerance is loaded first so that it stays in effect when the optional
      // tolerance input is left empty.
      double tol = DocumentTolerance();
      // GetData leaves degree untouched when the optional input is empty, so the input curve's own
      // degree remains the default.
      DA.GetData<int>(1, ref degree);
      DA.GetData<double>(2, ref tol);

      // Compute
      Rhino.Geometry.Curve fitted = crv.Fit(degree, tol, -1.0);

      // Output
      DA.SetData(0, fitted);
    }

    /// <summary>
    /// Provides an Icon for every component that will be visible in the User Interface.
    /// Icons need to be 24x24 pixels.
    /// </summary>
    protected override System.Drawing.Bitmap Icon
    {
      get { return Properties.Resources.FitCrv_24x24; }
    }

    /// <summary>
    /// Gets the unique ID for this component. Do not change this ID after release.
    /// </summary>
    public override Guid ComponentGuid
    {
      get { return new Guid("{A3F9F19E-3E6C-4ac7-97C3-946DE32C3E8E}"); }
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
