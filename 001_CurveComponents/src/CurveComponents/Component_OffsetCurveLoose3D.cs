/*
 * Offsets a curve loosely: each NURBS control point is moved a fixed distance along a direction
 * built from its neighbours, instead of computing a true offset. SolveInstance converts the input
 * to NURBS. Each control point gets the unit vector opposite the sum of the unit vectors to its
 * previous and next points. Zero directions are then filled from the nearest points that have one,
 * and every point is moved by direction times distance. The index helpers wrap across the seam of
 * closed and periodic curves so that end points see neighbours on the other side. OffsetCurve
 * repeats the same steps on a curve passed to it, and MeasureDeviation compares two curves by
 * sampled distances.
 */
using System;

using Grasshopper.Kernel;
using Rhino.Geometry;

namespace CurveComponents
{
  public class Component_OffsetCurveLoose3D : GH_Component, IGH_InitCodeAware
  {
    public Component_OffsetCurveLoose3D()
      : base("松弛偏移3D", "Offset (3D)", "Offset the control-points of a curve with a specified distance in 3D.", "曲线", "Util")
    { }

    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.hidden; }
    }

    public override Guid ComponentGuid
    {
      get { return new Guid("{C6FE61E7-25E2-4333-9172-F4E2A123FCFE}"); }
    }

    protected override System.Drawing.Bitmap Icon
    {
      get { return Properties.Resources.CurveOffsetLoose_24x24; }
    }

    #region IGH_InitCodeAware implementation
    /// <summary>
    /// Init code typed when the component is placed goes to the distance input (index 1).
    /// </summary>
    void IGH_InitCodeAware.SetInitCode(string code)
    {
      AssignInitCodeToInputParameter(1, code);
    }
    #endregion

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "要偏移的曲线", GH_ParamAccess.item);
      pManager.AddNumberParameter("距离", "D", "偏移距离", GH_ParamAccess.item, 1.0);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "产生的偏移", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    { 
      // Retrieve Curve
      Curve inCurve = null;
      if (!DA.GetData(0, ref inCurve))
        return;

      // Retrieve Distance
      double distance = Double.NaN;
      if (!DA.GetData(1, ref distance))
        return;

      // Distance is NaN
      if (!Rhino.RhinoMath.IsValidDouble(distance))
        return;

      // Zero Offset
      if (distance == 0.0)
      {
        DA.SetData(0, inCurve);
        return;
      }

      NurbsCurve curve = inCurve.ToNurbsCurve();
      int count = curve.Points.Count;
      Point3d[] points = new Point3d[count];
      Vector3d[] cpDir = new Vector3d[count];
      Plane[] frames = new Plane[count];
      for (int i = 0; i < count; ++i)
      {
        points[i] = curve.Points[i].Location;

        double t = curve.GrevilleParameter(i);
        frames[i] = new Plane(curve.PointAt(t), curve.TangentAt(t));

        // The direction points away from the bend. Example: a point at (0,0,0) with neighbours
        // (-1,1,0) and (1,1,0) has unit vectors summing to (0,1.414,0); negated and unitized, that
        // gives (0,-1,0).
        Point3d prev = PrevControlPoint(curve, i);
        Point3d next = NextControlPoint(curve, i);
        Vector3d vp = prev - points[i];
        Vector3d vn = next - points[i];
        // A direction stays zero when a neighbour coincides with the point, or when the two unit
        // vectors cancel. At index 0 of an open curve, the previous index is the point itself, so
        // its direction is zero.
        if (vp.Unitize() && vn.Unitize())
        {
          cpDir[i] = -(vp + vn);
          if (!cpDir[i].Unitize())
            cpDir[i] = Vector3d.Zero;
        }
      }

      for (int i = 0; i < count; ++i)
      {
        // Each zero direction is filled by searching backward and then forward through CpIndex for
        // the nearest non-zero direction. Each search is bounded by the control-point count and
        // stops at -1, which CpIndex returns past an open curve's ends. Directions filled earlier
        // in this loop are visible to later searches.
        if (cpDir[i].IsZero)
        {
          Vector3d prevDir = Vector3d.Zero;
          Vector3d nextDir = Vector3d.Zero;

          Point3d prevPoint = points[i];
          Point3d nextPoint = points[i];

          int pi = CpIndex(curve, i);
          for (int j = 0; j < curve.Points.Count; ++j)
          {
            pi = CpIndex(curve, pi - 1);
            if (pi < 0)
              break;

            if (!cpDir[pi].IsZero)
            {
              prevDir = cpDir[pi];
              prevPoint = points[pi];
              break;
            }
          }

          pi = CpIndex(curve, i);
          for (int j = 0; j < curve.Points.Count; ++j)
          {
            pi = CpIndex(curve, pi + 1);
            if (pi < 0)
              break;

            if (!cpDir[pi].IsZero)
            {
              nextDir = cpDir[pi];
              nextPoint = points[pi];
              break;
            }
          }

          // If no direction is found on either side, for example when every direction is zero, the
          // input curve is returned with a warning.
          if (prevDir.IsZero && nextDir.IsZero)
          {
            AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Curve cannot be offset");
            DA.SetData(0, inCurve);
            return;
          }
          else if (prevDir.IsZero)
            cpDir[i] = nextDir;
          else if (nextDir.IsZero)
            cpDir[i] = prevDir;
          else
          {
            // With both sides found, the two directions are blended by where the point projects
            // onto the line between their points. Example: ct 0.25 gives prevDir + 0.25*(nextDir -
            // prevDir). ct can fall outside 0..1, and the blend is not unitized, so its length can
            // differ from 1 and scale the move.
            double ct = new Line(prevPoint, nextPoint).ClosestParameter(points[i]);
            cpDir[i] = prevDir + ct * (nextDir - prevDir);
          }
        }
      }


      // ControlPoint is a struct, so each moved copy must be written back into Points; its weight
      // is carried along unchanged. A negative distance moves points toward the bend.
      for (int i = 0; i < curve.Points.Count; ++i)
      {
        ControlPoint controlPoint = curve.Points[i];
        controlPoint.Location += cpDir[i] * distance;
        curve.Points[i] = controlPoint;
      }

      DA.SetData(0, curve);
    }

    /// <summary>
    /// Runs the same direction computation and move as SolveInstance, in place on the given curve.
    /// It returns false with a warning, before any point is moved, when some zero direction cannot
    /// be filled.
    /// </summary>
    private bool OffsetCurve(NurbsCurve curve, double distance)
    {
      int count = curve.Points.Count;
      Point3d[] points = new Point3d[count];
      Vector3d[] cpDir = new Vector3d[count];
      Plane[] frames = new Plane[count];
      for (int i = 0; i < count; ++i)
      {
        points[i] = curve.Points[i].Location;

        double t = curve.GrevilleParameter(i);
        frames[i] = new Plane(curve.PointAt(t), curve.TangentAt(t));

        Point3d prev = PrevControlPoint(curve, i);
        Point3d next = NextControlPoint(curve, i);
        Vector3d vp = prev - points[i];
        Vector3d vn = next - points[i];
        if (vp.Unitize() && vn.Unitize())
        {
          cpDir[i] = -(vp + vn);
          if (!cpDir[i].Unitize())
            cpDir[i] = Vector3d.Zero;
        }
      }

      for (int i = 0; i < count; ++i)
      {
        if (cpDir[i].IsZero)
        {
          Vector3d prevDir = Vector3d.Zero;
          Vector3d nextDir = Vector3d.Zero;

          Point3d prevPoint = points[i];
          Point3d nextPoint = points[i];

          int pi = CpIndex(curve, i);
          for (int j = 0; j < curve.Points.Count; ++j)
          {
            pi = CpIndex(curve, pi - 1);
            if (pi < 0)
              break;

            if (!cpDir[pi].IsZero)
            {
              prevDir = cpDir[pi];
              prevPoint = points[pi];
              break;
            }
          }

          pi = CpIndex(curve, i);
          for (int j = 0; j < curve.Points.Count; ++j)
          {
            pi = CpIndex(curve, pi + 1);
            if (pi < 0)
              break;

            if (!cpDir[pi].IsZero)
            {
              nextDir = cpDir[pi];
              nextPoint = points[pi];
              break;
            }
          }

          if (prevDir.IsZero && nextDir.IsZero)
          {
            AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Curve cannot be offset");
            return false;
          }
          else if (prevDir.IsZero)
            cpDir[i] = nextDir;
          else if (nextDir.IsZero)
            cpDir[i] = prevDir;
          else
          {
            double ct = new Line(prevPoint, nextPoint).ClosestParameter(points[i]);
            cpDir[i] = prevDir + ct * (nextDir - prevDir);
          }
        }
      }


      for (int i = 0; i < curve.Points.Count; ++i)
      {
        ControlPoint controlPoint = curve.Points[i];
        controlPoint.Location += cpDir[i] * distance;
        curve.Points[i] = controlPoint;
      }

      return true;
    }

    /// <summary>
    /// Maps an index one step outside the array, or inside a periodic tail, to a real index. -1 and
    /// count wrap for closed curves and give -1 for open ones; anything further out is -1. A
    /// periodic curve repeats its first Degree points at the end, so tail indices map to their
    /// twins at the front: with count 10 and degree 3, index 8 maps to 3-(10-8) = 1.
    /// </summary>
    private static int CpIndex(NurbsCurve curve, int index)
    {
      int count = curve.Points.Count;

      // Minimum index check
      if (index < -1)
        return -1;

      // Maximum index check
      if (index > count)
        return -1;

      // Start Check
      if (index == -1)
      {
        if (!curve.IsClosed)
          return -1;

        // A closed non-periodic curve repeats its first point as its last, so stepping before 0
        // skips that duplicate and lands on count-2. A periodic curve lands on count-(Degree+1),
        // which is 6 for count 10 and degree 3, the point just before the duplicated tail.
        if (!curve.IsPeriodic)
          return count - 2;

        return count - (curve.Degree + 1);
      }

      // End check
      if (index == count)
      {
        if (!curve.IsClosed)
          return -1;

        // Stepping past the end of a closed non-periodic curve lands on 1, just after the repeated
        // point 0; a periodic curve lands on Degree, the first point after the duplicated start.
        if (!curve.IsPeriodic)
          return 1;

        return curve.Degree;
      }

      // Periodic array index
      if (curve.IsPeriodic && index >= count - curve.Degree)
        return curve.Degree - (count - index);

      return index;
    }

    private static Point3d PrevControlPoint(NurbsCurve curve, int index)
    {
      return curve.Points[PrevControlPointIndex(curve, index)].Location;
    }

    /// <summary>
    /// At index 0 of an open curve this returns 0, the point itself; the resulting zero vector is
    /// what leaves that end's direction for the filling pass.
    /// </summary>
    private static int PrevControlPointIndex(NurbsCurve curve, int index)
    {
      if (index > 0)
        return index - 1;

      if (!curve.IsClosed)
        return 0;

      if (!curve.IsPeriodic)
        return curve.Points.Count - 2;

      return curve.Points.Count - (curve.Degree + 1);
    }

    private static Point3d NextControlPoint(NurbsCurve curve, int index)
    {
      return curve.Points[NextControlPointIndex(curve, index)].Location;
    }

    /// <summary>
    /// At the last index of an open curve this returns that index itself, so the end point also
    /// starts with a zero direction.
    /// </summary>
    private static int NextControlPointIndex(NurbsCurve curve, int index)
    {
      int count = curve.Points.Count;
      if (index < count - 1)
        return index + 1;

      if (!curve.IsClosed)
        return count - 1;

      if (!curve.IsPeriodic)
        return 1;

      return curve.Degree;
    }

    /// <summary>
    /// Samples both curves at the same parameters, 50 per span of c0 with both domain ends
    /// included. It returns the largest amount by which their distance exceeds |target|, together
    /// with the parameter where that happens; if the distance never exceeds |target|, it returns 0
    /// and parameter 0.
    /// </summary>
    private static double MeasureDeviation(Curve c0, Curve c1, double target, out double parameter)
    {
      parameter = 0.0;
      double max = 0.0;

      Interval d = c0.Domain;
      int count = c0.SpanCount * 50;
      for (int i = 0; i <= count; ++i)
      {
        double t = (double)i / count;
        t = d.ParameterAt(t);

        Point3d pt0 = c0.PointAt(t);
        Point3d pt1 = c1.PointAt(t);
        double dif = pt0.DistanceTo(pt1) - Math.Abs(target);

        if (dif > max)
        {
          max = dif;
          parameter = t;
        }
      }

      return max;
    }
  }
}
