/*
 * Evaluates a curve at a given parameter and returns the point, the curvature vector and an
 * osculating circle. SolveInstance reads both inputs and samples the point, tangent and curvature
 * at that parameter. It sets the point and vector outputs before deciding on the third output, so
 * those two are filled even when no circle can be built.
 */
using Grasshopper.Kernel;
using Rhino.Geometry;
using System;

namespace AnalysisComponents
{
  /// <summary>
  /// Calcualte curve's curvature at parameter t.
  /// </summary>
  public class Component_CurveCurvature : GH_Component
  {
    /// <summary>
    /// Constructor
    /// </summary>
    public Component_CurveCurvature()
      : base("曲率", "曲率", "求指定参数处曲线的曲率。", "曲线", "Analysis")
    { }
    #region Component I/O

    /// <summary>
    /// Component Input register
    /// </summary>
    /// <param name="pManager"></param>
    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "要求值的曲线", GH_ParamAccess.item);
      pManager.AddNumberParameter("参数", "t", "曲线区间内要求值的参数", GH_ParamAccess.item);
    }
    /// <summary>
    /// Component Output register
    /// </summary>
    /// <param name="pManager"></param>
    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddPointParameter("点", "P", "曲线上{t}处的点", GH_ParamAccess.item);
      pManager.AddVectorParameter("曲率", "K", "{t}处的曲率向量", GH_ParamAccess.item);
      pManager.AddCurveParameter("曲率", "C", "{t}处的曲率圆", GH_ParamAccess.item);
    }
    #endregion

    /// <summary>
    /// Actual solver
    /// </summary>
    /// <param name="DA"></param>
    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Curve crv = null;
      if (!DA.GetData(0, ref crv))
        return;

      double dblParameter = double.NaN;
      if (!DA.GetData(1, ref dblParameter))
        return;
      if (!Rhino.RhinoMath.IsValidDouble(dblParameter))
        return;

      //Execute algorithm    
      Point3d point_onCurve = crv.PointAt(dblParameter);
      Vector3d tangent = crv.TangentAt(dblParameter);
      // The curvature vector's length is the curvature, one over the radius, and it points toward
      // the centre of curvature; the circle construction below relies on both facts.
      Vector3d curvature = crv.CurvatureAt(dblParameter);

      double length = curvature.Length;

      //Assign data to parameters
      DA.SetData(0, point_onCurve);
      DA.SetData(1, curvature);


      // Below this length the curve is treated as straight here, so output 2 gets a 200-unit line
      // along the unit tangent instead of a circle, running 100 units each way from the point.
      if (length < 1.490116119385E-08)
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, string.Format("此处的曲率为无限:{0}", dblParameter));
        var ln = new Line(point_onCurve - (tangent * 100), point_onCurve + (tangent * 100));
        DA.SetData(2, ln);
        return;
      }

      // Dividing by the squared length gives a vector that points at the centre and whose length
      // is the radius. Example: a curvature of length 0.5 gives a vector of length 2, so the point
      // plus twice that vector lies 4 units away, at the opposite end of a diameter. The circle
      // through the point, tangent to the curve there and passing through that far point, has
      // radius 2.
      var uv = curvature / (length * length);
      var arc = new Circle(point_onCurve, tangent, point_onCurve + (uv * 2.0));

      // If the circle fails validation, an error is raised and output 2 stays empty.
      if (!arc.IsValid)
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "曲率计算过程中发生错误");
        return;
      }
      DA.SetData(2, arc);
    }

    /// <summary>
    /// Code Hiding
    /// </summary>
    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.tertiary | GH_Exposure.obscure; }
    }

    /// <summary>
    /// Get's unique component Guid
    /// </summary>
    public override Guid ComponentGuid
    {
      get { return new Guid("{AAA665BD-FD6E-4ccb-8D2C-C5B33072125D}"); }
    }


    /// <summary>
    /// Component icon definition
    /// </summary>
    protected override System.Drawing.Bitmap Icon
    {
      get
      {
        return CurveComponents.Properties.Resources.CurveCurvature_24x24;
      }
    }
  }
}
