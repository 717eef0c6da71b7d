using System;
using System.Collections.Generic;
using Grasshopper.Kernel;
using Rhino.Geometry;

namespace AnalysisComponents
{
  /// <summary>
  /// Finds the closest location on a curve to a 3d reference point.
  /// </summary>
  public class Component_CurveClosestPoint : GH_Component
  {
    /// <summary>
    /// Initializes a new instance of the Component_CurveClosestPoint class.
    /// </summary>
    public Component_CurveClosestPoint()
      : base("曲线最相近点", "Crv CP", "查找曲线上最相近的点。", "曲线", "Analysis")
    {
    }

    /// <summary>
    /// Registers all the input parameters for this component.
    /// </summary>
    protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
    {
      pManager.AddPointParameter("点", "P", "要投影到曲线上的点", GH_ParamAccess.item);
      pManager.AddCurveParameter("曲线", "C", "要被投影至的曲线", GH_ParamAccess.item);
    }

    /// <summary>
    /// Registers all the output parameters for this component.
    /// </summary>
    protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
    {
      pManager.AddPointParameter("点", "P", "曲线上离基准点最相近的点", GH_ParamAccess.item);
      pManager.AddNumberParameter("参数", "t", "最近相点在曲线区间内的参数", GH_ParamAccess.item);
      pManager.AddNumberParameter("距离", "D", "基准点与曲线的距离", GH_ParamAccess.item);
    }

    public override IEnumerable<string> Keywords
    {
      get { return new[] { "CP", "Nearest" }; }
    }

    /// <summary>
    /// This is the method that actually does the work.
    /// </summary>
    /// <param name="DA">The DA object is used to retrieve from inputs and store in outputs.</param>
    protected override void SolveInstance(IGH_DataAccess DA)
    {
      //-----------------------------------------------------------------------
      //Declare input variables.
      //-----------------------------------------------------------------------
      Point3d pt = Point3d.Unset;
      if (!DA.GetData(0, ref pt)) { return; }
      // An unset or invalid point would make the projection meaningless, so nothing is output.
      if (!pt.IsValid)
        return;

      Curve crv = null;
      if (!DA.GetData(1, ref crv)) { return; }


      //-----------------------------------------------------------------------
      // Compute input parameters
      //-----------------------------------------------------------------------

      //Get closest point at curve
      double t = double.NaN;
      // If the search fails, no outputs are set and an error is added.
      if (!crv.ClosestPoint(pt, out t))
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "曲线投影失败。");
        return;
      }

      //Find point at parameter on curve
      Point3d onCurve = crv.PointAt(t);

      //Compute distance between input point and output point
      double distance = pt.DistanceTo(onCurve);

      //-----------------------------------------------------------------------
      //Assign output variables.
      //-----------------------------------------------------------------------
      DA.SetData(0, onCurve);
      // t is a domain parameter of C.
      DA.SetData(1, t);
      // The distance is measured to the point rebuilt from t, so D always matches the P output.
      DA.SetData(2, distance);
    }

    /// <summary>
    /// Gets the exposure of this component.
    /// </summary>
    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.secondary; }
    }

    /// <summary>
    /// Gets the unique ID for this component. Do not change this ID after release.
    /// </summary>
    public override Guid ComponentGuid
    {
      get { return new Guid("{2DC44B22-B1DD-460a-A704-6462D6E91096}"); }
    }

    /// <summary>
    /// Gets the icon for this component.
    /// </summary>
    protected override System.Drawing.Bitmap Icon
    {
      get
      {
        return CurveComponents.Properties.Resources.CurveClosestPoint_24x24;
      }
    }
  }
}
