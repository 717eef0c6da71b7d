/*
 * Decides whether to reverse a curve so that it runs the same way as an optional guide, and
 * outputs the curve with a flag telling whether it was reversed. SolveInstance picks one of three
 * paths. With no guide it always reverses. With an open, nearly straight guide it compares the
 * start-to-end chords. With any other guide it fits a plane to each curve and compares the winding
 * of their control polygons in those planes; when the plane normals are neither roughly parallel
 * nor roughly opposite, it falls back to tangent voting in IsAligned.
 */
using System;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;
using Rhino.Collections;

namespace CurveComponents
{
  public class Component_FlipCurve : GH_Component
  {
    public Component_FlipCurve()
      : base("翻转曲线", "Flip", "使用可选的导引曲线来翻转曲线。", "曲线", "Util")
    { }

    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.primary; }
    }

    protected override string HelpDescription
    {
      get
      {
        string result = Description;
        result += "若基准曲线方向与导引曲线反平行超过50％，则基准曲线被翻转，且“翻转动作”设为True。";
        result += "若无提供导引，曲线总会被翻转。";
        return result;
      }
    }

    public override Guid ComponentGuid
    {
      get { return new Guid("{22990B1F-9BE6-477c-AD89-F775CD347105}"); }
    }

    protected override System.Drawing.Bitmap Icon
    {
      get { return Properties.Resources.CurveFlip_24x24; }
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "要翻转的曲线", GH_ParamAccess.item);
      pManager.AddCurveParameter("导引", "G", "(可选)导引曲线", GH_ParamAccess.item);
      pManager[1].Optional = true;
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "已翻转的曲线", GH_ParamAccess.item);
      pManager.AddBooleanParameter("标志", "F", "翻转动作", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      // Retrieve input
      Curve inCurve = null;
      Curve guide = null;
      if (!DA.GetData(0, ref inCurve))
        return;

      DA.GetData(1, ref guide);

      #region Single curve

      if (guide == null)
      {
        inCurve.Reverse();
        DA.SetData(0, inCurve);
        DA.SetData(1, true);
        return;
      }

      #endregion

      #region Linear guide

      // A guide counts as linear only if it is open and straight within 1% of its length; for
      // example, a 200-unit guide must stay within 2 units of a line.
      bool linear = (!guide.IsClosed && guide.IsLinear(guide.GetLength() * 0.01));
      if (linear)
      {
        Vector3d guideSpan = guide.PointAtEnd - guide.PointAtStart;

        // A closed curve starts and ends at the same point, so its chord has no direction to
        // compare; it is returned unflipped with the flag set to false.
        if (inCurve.IsClosed)
        {
          AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "封闭曲线不能与线性引导相比较");
          DA.SetData(0, inCurve);
          DA.SetData(1, false);
          return;
        }

        Vector3d curveSpan = inCurve.PointAtEnd - inCurve.PointAtStart;

        // With a 90° tolerance, result 1 means the two chords point less than 90° apart, so the
        // curve already follows the guide; any other result leads to a reversal.
        if (guideSpan.IsParallelTo(curveSpan, Rhino.RhinoMath.ToRadians(90.0)) == 1)
        {
          DA.SetData(0, inCurve);
          DA.SetData(1, false);
          return;
        }

        inCurve.Reverse();
        DA.SetData(0, inCurve);
        DA.SetData(1, true);
        return;
      }

      #endregion

      #region Curve guide

      // Construct frames and curve control polygons
      Plane inFrame = CurvePlane(inCurve);
      Plane guideFrame = CurvePlane(guide);

      Polyline inPolygon = inCurve.ToNurbsCurve().Points.ControlPolygon();
      Polyline guidePolygon = guide.ToNurbsCurve().Points.ControlPolygon();

      // The plane normals choose the case: 1 when they are within 45° of each other, -1 when they
      // are within 45° of opposite, 0 otherwise.
      Vector3d v0 = inFrame.ZAxis;
      int helper = v0.IsParallelTo(guideFrame.ZAxis, Rhino.RhinoMath.ToRadians(45.0));
      switch (helper)
      {
        #region Different Planes (for sure)

        // The normals point roughly opposite, so the same winding seen from each plane's own
        // normal means the curves really run opposite ways; that is why matching windings trigger
        // a reversal here.
        case (-1):
          {
            // If the curve orientation is different, then
            // there is no need to reverse the orientation.

            bool inClockwise = IsClockwise(inPolygon, inFrame);
            bool guideClockwise = IsClockwise(guidePolygon, guideFrame);

            if (inClockwise != guideClockwise)
            {
              DA.SetData(0, inCurve);
              DA.SetData(1, false);
              return;
            }

            inCurve.Reverse();
            DA.SetData(0, inCurve);
            DA.SetData(1, true);
            return;
          }

        #endregion

        #region Parallel Planes

        // The normals agree within 45°, so matching windings mean the curves already run the same
        // way.
        case (1):
          {
            bool inClockwise = IsClockwise(inPolygon, inFrame);
            bool guideClockwise = IsClockwise(guidePolygon, guideFrame);

            if (inClockwise == guideClockwise)
            {
              DA.SetData(0, inCurve);
              DA.SetData(1, false);
              return;
            }

            inCurve.Reverse();
            DA.SetData(0, inCurve);
            DA.SetData(1, true);
            return;
          }

        #endregion

        #region Co-planar?

        // The planes are too tilted for winding to be comparable, so sampled tangents decide
        // instead.
        default:
          {
            AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "引导和曲线非大致共面，翻转行为可能是不可测的。");
            if (IsAligned(inCurve, guide))
            {
              DA.SetData(0, inCurve);
              DA.SetData(1, false);
              return;
            }

            inCurve.Reverse();
            DA.SetData(0, inCurve);
            DA.SetData(1, true);
            return;
          }

          #endregion
      }

      #endregion
    }

    #region Private Helpers
    /// <summary>
    /// Returns the curve's own plane when it is planar within 1% of its length. Failing that, it
    /// returns a plane fitted to the control points; if the fit fails, it returns Plane.Unset.
    /// </summary>
    private Plane CurvePlane(Curve curve)
    {
      Plane plane;
      if (curve.TryGetPlane(out plane, (curve.GetLength() * 0.01)))
        return plane;

      Polyline cp = curve.ToNurbsCurve().Points.ControlPolygon();
      var result = Plane.FitPlaneToPoints(cp, out plane);
      if (result == Rhino.Geometry.PlaneFitResult.Success)
        return plane;

      return Plane.Unset;
    }

    private bool IsClockwise(Polyline cp, Plane plane)
    {
      // Maps the polygon into world XY and flattens Z, so the sum below uses only in-plane
      // coordinates. The Polyline passed in is changed in place, including the closing point added
      // below.
      cp.Transform(Transform.PlaneToPlane(plane, Plane.WorldXY));
      cp.Transform(Transform.PlanarProjection(Plane.WorldXY));

      if (!cp.IsClosed)
        cp.Add(cp[0]);

      // Sum of (x2-x1)(y2+y1) around the closed loop is positive for clockwise order. Example: the
      // square (0,0),(0,1),(1,1),(1,0) back to (0,0) gives terms 0, 2, 0, 0, which sum to 2 > 0,
      // so it is clockwise.
      double sum = 0.0;
      for (int i = 0; i < cp.Count - 1; i++)
      {
        double x = cp[i + 1].X - cp[i].X;
        double y = cp[i + 1].Y + cp[i].Y;
        sum += (x * y);
      }

      return sum > 0.0;
    }

    /// <summary>
    /// Tangent vote: each sample whose tangent is not pointing against the guide tangent at the
    /// closest guide point adds one, and the others subtract one. A tie counts as aligned.
    /// </summary>
    private bool IsAligned(Curve curve, Curve guide)
    {
      // Sample count: the span count times the curve degree, the degree capped at 3
      int count = (curve.SpanCount * Math.Min(curve.Degree, 3));

      int result = 0;
      for (int i = 0; i < count; i++)
      {
        double t = curve.Domain.ParameterAt(((double)(i)) / count);

        Point3d bp = curve.PointAt(t);
        Vector3d bt = curve.TangentAt(t);

        double gt;
        // A sample for which no closest guide point is found casts no vote.
        if (guide.ClosestPoint(bp, out gt))
        {
          Vector3d gt1 = guide.TangentAt(gt);
          if (bt.IsParallelTo(gt1, Rhino.RhinoMath.ToRadians(90.0)) >= 0)
            result++;
          else
            result--;
        }
      }
      return result >= 0;
    }
    #endregion
  }
}
