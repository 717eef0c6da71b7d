/*
 * Reports whether a point lies left of, right of, or on a curve, judged in one plane. That plane
 * is the supplied one, or else a plane fitted to the curve with its normal turned upward. If no
 * plane is fitted, the projection stays on WorldXY and the curve is not flattened. FlatCurve
 * stores the curve flattened into the plane along with the projection transform, and it is cached
 * in _flat between solutions. Update reuses the cached instance only when the same curve goo, plus
 * the same plane when one is given, arrives again. DetermineSide projects the point, finds the
 * closest curve point, and signs the cross product of the offset and the tangent against the plane
 * normal.
 */
using System;
using System.Drawing;
using Grasshopper.GUI;
using Grasshopper.GUI.Canvas;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino.Display;
using Rhino.Geometry;

namespace AnalysisComponents
{
  public class Component_CurveSide : GH_Component
  {
    class FlatCurve
    {
      /// <summary>
      /// Kept only for the identity check in Update.
      /// </summary>
      private readonly GH_Curve _goo;
      private readonly Curve _curve;

      private readonly Plane _plane;
      /// <summary>
      /// True when the plane came from the optional input rather than from the curve.
      /// </summary>
      private readonly bool _planeOverride;

      private readonly Transform _project;

      public FlatCurve(GH_Curve goo)
      {
        if (goo == null)
          throw new ArgumentNullException("goo");

        this._goo = goo;
        this._planeOverride = false;

        this._curve = goo.Value;
        this._plane = Plane.WorldXY;
        this._project = Transform.PlanarProjection(_plane);

        if (_curve == null)
          return;

        // The large tolerance lets even a clearly non-planar curve yield a fitted plane; such a
        // curve is flattened below.
        if (!_curve.TryGetPlane(out _plane, 1000.0))
          return;

        // Turning the normal to non-negative Z keeps left and right as seen from above.
        if (_plane.ZAxis.Z < 0.0)
          _plane.Flip();

        _project = Transform.PlanarProjection(_plane);

        if (!_curve.IsPlanar())
        {
          _curve = _curve.DuplicateCurve();
          _curve.Transform(_project);
        }
      }

      public FlatCurve(GH_Curve goo, Plane plane)
      {
        if (goo == null)
          throw new ArgumentNullException("goo");

        this._goo = goo;
        this._plane = plane;
        this._planeOverride = true;

        this._curve = goo.Value;
        this._project = Transform.PlanarProjection(_plane);

        if (_curve == null)
          return;

        _curve = _curve.DuplicateCurve();
        _curve.Transform(_project);
      }

      public FlatCurve Update(GH_Curve goo)
      {
        // Moving from an input plane to none always builds a new instance.
        if (this._planeOverride)
          return new FlatCurve(goo);

        if (ReferenceEquals(goo, this._goo))
          return this;

        return new FlatCurve(goo);
      }

      public FlatCurve Update(GH_Curve goo, Plane plane)
      {
        // Moving from an automatic plane to an input plane always builds a new instance.
        if (!this._planeOverride)
          return new FlatCurve(goo, plane);

        if (ReferenceEquals(goo, this._goo) && this._plane == plane)
          return this;

        return new FlatCurve(goo, plane);
      }

      public bool DetermineSide(Point3d point, out bool left, out bool right, out int kind)
      {
        left = false;
        right = false;
        kind = 0;

        if (_curve == null)
          return false;

        point.Transform(_project);

        double t;
        _curve.ClosestPoint(point, out t);

        var cpt = _curve.PointAt(t);
        cpt.Transform(_project);

        // r points from the closest curve point to the test point; if the point lies on the curve,
        // r cannot be unitised and the result is true with kind 0, meaning coincident.
        var r = point - cpt;

        if (!r.Unitize())
          return true;

        // Tangents from below and above t differ at a kink, so both are taken.
        var u = _curve.DerivativeAt(t, 1, CurveEvaluationSide.Below);
        var v = _curve.DerivativeAt(t, 1, CurveEvaluationSide.Above);

        var d0 = u[1];
        var d1 = v[1];

        d0.Transform(_project);
        d1.Transform(_project);

        if (!d0.Unitize() || !d1.Unitize())
          return true;

        var x0 = Vector3d.CrossProduct(r, d0);
        var x1 = Vector3d.CrossProduct(r, d1);

        // A false return makes SolveInstance warn and output 0, false, false.
        if (!x0.IsValid || !x1.IsValid)
          return false;

        var l0 = x0.SquareLength;
        var l1 = x1.SquareLength;

        // The tangent more nearly perpendicular to r gives the longer cross product and decides
        // the side.
        var x = l0 > l1 ? x0 : x1;

        // With a 90° tolerance this returns 1 along the normal and −1 against it; a curve running
        // +X in WorldXY with the point at +Y gives r × d = Y × X = −Z, so s = −1, which is left.
        var s = x.IsParallelTo(_plane.ZAxis, 0.5 * Math.PI);
        if (s < 0)
        {
          kind = -1;
          left = true;
          right = false;
        }
        else if (s > 0)
        {
          kind = 1;
          right = true;
          left = false;

        }

        return true;
      }
    }

    /// <summary>
    /// Persists across solutions and is replaced or kept through Update.
    /// </summary>
    private FlatCurve _flat;

    public Component_CurveSide() : base("曲线侧", "侧面", "查找点所在的曲线的侧面", "曲线", "Analysis")
    {

    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddCurveParameter("曲线", "C", "基准曲线", GH_ParamAccess.item);
      pManager.AddPointParameter("点", "P", "要测量的点。", GH_ParamAccess.item);
      pManager.AddPlaneParameter("平面", "Pl", "(可选)于其中测量的平面。若无连入，则使用曲线平面。", GH_ParamAccess.item);
      pManager[2].Optional = true;
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddIntegerParameter("侧面", "S", "发现点在曲线的哪一侧(-1=左，0=重合，+1=右)。", GH_ParamAccess.item);
      pManager.AddBooleanParameter("左侧", "L", "指示点是否在曲线左侧的布尔值。", GH_ParamAccess.item);
      pManager.AddBooleanParameter("右侧", "R", "指示点是否在曲线右侧的布尔值。", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess access)
    {
      GH_Curve gcurve = null;

      var plane = Plane.Unset;
      var point = Point3d.Unset;

      if (!access.GetData(0, ref gcurve))
        return;

      if (gcurve.Value == null)
        return;

      if (!access.GetData(1, ref point))
        return;

      // GetData fails when the optional plane is not connected, and the curve's own plane is used
      // instead.
      if (!access.GetData(2, ref plane))
      {
        if (this._flat == null)
          this._flat = new FlatCurve(gcurve);
        else
          this._flat = this._flat.Update(gcurve);
      }
      else
      {
        if (this._flat == null)
          this._flat = new FlatCurve(gcurve, plane);
        else
          this._flat = this._flat.Update(gcurve, plane);
      }



      bool left, right;
      int kind;
      if (this._flat.DetermineSide(point, out left, out right, out kind))
      {
        access.SetData(0, kind);
        access.SetData(1, left);
        access.SetData(2, right);
      }
      else
      {
        this.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无法确定哪侧");
        access.SetData(0, 0);
        access.SetData(1, false);
        access.SetData(2, false);
      }
    }


    public override Guid ComponentGuid
    {
      get { return new Guid("{BB2E13DA-09CA-43FD-BEF8-8D71F3653AF9}"); }
    }

    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.secondary | GH_Exposure.obscure; }
    }

    protected override Bitmap Icon
    {
      get { return CurveComponents.Properties.Resources.CurveSide_24x24; }
    }
  }
}
