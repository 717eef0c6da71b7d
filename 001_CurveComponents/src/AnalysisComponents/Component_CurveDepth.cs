/*
 * Samples a planar curve at evenly spaced parameters. At each sample it casts two rays in the
 * curve plane, perpendicular to the tangent, one on each side, and records the distance to the
 * nearest point where they meet the curve as the depth. The shallowest and deepest finite depths
 * fill the four outputs. Each pair of neighbouring samples becomes a coloured preview segment,
 * with colours taken from a gradient built from Min and Max. BeforeSolveInstance empties the
 * segment list and bounds, SolveInstance refills them, and ClippingBox and DrawViewportWires read
 * them for the viewport.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Grasshopper.GUI.Canvas;
using Grasshopper.GUI.Gradient;
using Grasshopper.Kernel;
using Rhino.Display;
using Rhino.Geometry;
using Rhino.Geometry.Intersect;

namespace AnalysisComponents
{
  public class Component_CurveDepth : GH_Component
  {
    /// <summary>
    /// Union of every preview segment's box, reset to empty before each solution so it covers all
    /// data items of the current solution only.
    /// </summary>
    private BoundingBox _bounds;

    /// <summary>
    /// Segments gathered across all SolveInstance calls of one solution and cleared in
    /// BeforeSolveInstance.
    /// </summary>
    private readonly List<DepthDisplay> _display = new List<DepthDisplay>();

    public Component_CurveDepth()
      : base("曲线深度", "Depth", "测量曲线的深度。", "曲线", "Analysis")
    { }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "基准曲线", GH_ParamAccess.item);
      pManager.AddNumberParameter("最小值", "Min", "最小深度", GH_ParamAccess.item, 1.0);
      pManager.AddNumberParameter("最大值", "Max", "最大深度", GH_ParamAccess.item, 10.0);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddNumberParameter("最小参数", "tMin", "沿曲线出现最小深度处的参数。", GH_ParamAccess.item);
      pManager.AddNumberParameter("最大深度", "dMin", "曲线的最小深度", GH_ParamAccess.item);
      pManager.AddNumberParameter("最大参数", "tMax", "沿曲线出现最大深度处的参数。", GH_ParamAccess.item);
      pManager.AddNumberParameter("最大深度", "dMax", "曲线的最大深度。", GH_ParamAccess.item);
    }

    protected override void BeforeSolveInstance()
    {
      // Clearing here rather than in SolveInstance keeps the segments of every data item while
      // dropping those of the previous solution.
      _display.Clear();
      _bounds = BoundingBox.Empty;
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Curve curve = null;
      if (!DA.GetData(0, ref curve))
        return;

      var min = double.NaN;
      var max = double.NaN;

      if (!DA.GetData(1, ref min))
        return;

      if (!DA.GetData(2, ref max))
        return;

      if (curve == null)
        return;

      if (!curve.IsPlanar())
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "仅平面曲线具有合理的深度度量。");
        return;
      }

      // Rays are 10% longer than the bounding box diagonal, so a ray from any curve point reaches
      // past the whole curve; a 30×40 box with diagonal 50 gives rays 55 long.
      var span = 1.1 * curve.GetBoundingBox(false).Diagonal.Length;

      Plane plane;
      if (!curve.TryGetPlane(out plane))
      {
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "曲线平面无法被决定。");
        return;
      }

      // Depths between Min and Max map to greens, depths below Min run from orange towards
      // orange-red, and for a finite Max the two grips at 1.5×Max give a sharp step from
      // orange-red to crimson, fading to dark red.
      var gradient = new GH_Gradient();
      if (min > 0.0)
        gradient.AddGrip(0.0, Color.OrangeRed);

      gradient.AddGrip(min, Color.Orange, Color.LimeGreen);
      gradient.AddGrip(max, Color.Green, Color.Orange);
      if (max < double.MaxValue)
      {
        gradient.AddGrip(1.5 * max, Color.OrangeRed);
        gradient.AddGrip(1.5 * max, Color.Crimson);
        gradient.AddGrip(double.MaxValue, Color.DarkRed);
      }

      var d = curve.Domain;

      // 50 samples per span plus the end point; a 3-span curve gives i = 150 and 151 measurements.
      var i = curve.SpanCount * 50;
      var measurements = new DepthMeasurement[i + 1];

      for (var j = 0; j <= i; j++)
      {
        // j/i runs from 0 to 1 and is mapped into the domain; with domain [2,6] and i = 4, j = 1
        // gives 0.25 and then t = 3.
        var t = (double) j/(double) i;
        t = d.ParameterAt(t);
        measurements[j] = new DepthMeasurement(curve, t, span, plane);
      }

      // The shallowest and deepest measured points (rays that hit nothing are left out).
      var hits = measurements.Where(m => !double.IsInfinity(m.Depth)).OrderBy(m => m.Depth).ToList();
      // If no ray meets the curve anywhere, all four outputs stay unset.
      if (hits.Count > 0)
      {
        DA.SetData(0, hits[0].Parameter);
        DA.SetData(1, hits[0].Depth);
        DA.SetData(2, hits[hits.Count - 1].Parameter);
        DA.SetData(3, hits[hits.Count - 1].Depth);
      }

      // n measurements give n−1 segments, one per neighbouring pair.
      for (var j = 0; j < measurements.Length - 1; j++)
      {
        var display = new DepthDisplay(measurements[j], measurements[j + 1], gradient);
        _bounds.Union(display.Line.BoundingBox);
        _display.Add(display);
      }
    }

    /// <summary>
    /// Depth stays PositiveInfinity when neither ray meets the curve.
    /// </summary>
    struct DepthMeasurement
    {
      private readonly double _depth, _parameter;
      private readonly Point3d _point;

      public DepthMeasurement(Curve curve, double parameter, double span, Plane plane)
      {
        var p = curve.PointAt(parameter);
        var v = curve.TangentAt(parameter);

        this._depth = double.PositiveInfinity;
        this._parameter = parameter;
        this._point = p;

        // A quarter turn about the plane normal makes the tangent an in-plane normal, and the ray
        // starts 0.02 from p so it does not begin on the curve.
        v.Rotate(0.5*Math.PI, plane.ZAxis);
        var line = new Line(p + 0.02*v, p + span*v);
        // Depth is the shortest distance from p to any intersection point on the curve.
        var curveInt = Intersection.CurveCurve(curve, new LineCurve(line), 0.01, 0.02);
        foreach (var ci in curveInt)
          _depth = Math.Min(_depth, ci.PointA.DistanceTo(p));

        // A further half turn flips the vector to the other side, so the depth is the nearer hit
        // of the two sides.
        v.Rotate(Math.PI, plane.ZAxis);
        line = new Line(p + 0.02*v, p + span*v);
        curveInt = Intersection.CurveCurve(curve, new LineCurve(line), 0.01, 0.02);
        foreach (var ci in curveInt)
          _depth = Math.Min(_depth, ci.PointA.DistanceTo(p));
      }

      public double Depth
      {
        get { return _depth; }
      }

      public double Parameter
      {
        get { return _parameter; }
      }

      public Point3d Point
      {
        get { return _point; }
      }
    }

    struct DepthDisplay
    {
      private readonly Line _line;
      private readonly Color _color;

      public DepthDisplay(DepthMeasurement m0, DepthMeasurement m1, GH_Gradient gradient)
      {
        _line = new Line(m0.Point, m1.Point);
        // Each segment is coloured by the smaller end depth, so a finite depth wins over an end
        // with no hit.
        var d = Math.Min(m0.Depth, m1.Depth);
        _color = gradient.ColourAt(d);
      }

      public Line Line
      {
        get { return _line; }
      }

      public void Draw(DisplayPipeline pipeline)
      {
        pipeline.DrawLine(_line, _color, 3);
      }
    }

    /// <summary>
    /// Adds the segment bounds to the default box so preview lines are not clipped.
    /// </summary>
    public override BoundingBox ClippingBox
    {
      get
      {
        var box = base.ClippingBox;
        box.Union(_bounds);
        return box;
      }
    }

    public override void DrawViewportWires(IGH_PreviewArgs args)
    {
      foreach (var display in _display)
      {
        display.Draw(args.Display);
      }
    }

    public override Guid ComponentGuid
    {
      get { return new Guid("{A583F722-240A-4FC9-AA1D-021720A4516A}"); }
    }

    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.quinary | GH_Exposure.hidden; }
    }

    protected override System.Drawing.Bitmap Icon
    {
      get { return null; }
    }
  }
}
