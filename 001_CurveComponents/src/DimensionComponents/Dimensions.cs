using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Rhino;
using Rhino.Display;
using Rhino.DocObjects;
using Rhino.Geometry;

namespace DimensionComponents
{
  /// <summary>
  /// A dimension laid out once as lines, arcs and texts; drawn, measured, moved and baked from them.
  /// </summary>
  public abstract class Dimension : IDimension
  {
    protected readonly List<Line> Lines = new List<Line>();
    protected readonly List<Arc> Arcs = new List<Arc>();
    protected readonly List<Text3d> Texts = new List<Text3d>();
    protected readonly double Size;

    protected Dimension(double size) { Size = size > 0 ? size : 1.0; }

    /// <summary>The user's text with {0} the measure (and further values); a text that is no format shows as typed.</summary>
    protected static string Format(string text, params object[] values)
    {
      try { return string.Format(text ?? string.Empty, values); }
      catch (FormatException) { return text; }
    }

    /// <summary>Text of the dimension's size, centred on a point, reading along x.</summary>
    protected void AddText(string text, Point3d at, Vector3d x, Vector3d y)
    {
      var plane = new Plane(at, x, y);
      if (!plane.IsValid) plane = new Plane(at, Vector3d.ZAxis);
      var t = new Text3d(text, plane, Size);
      t.TextPlane = new Plane(plane.PointAt(-0.3 * Size * text.Length, -0.5 * Size), plane.XAxis, plane.YAxis);
      Texts.Add(t);
    }

    /// <summary>An open arrow head at tip pointing along dir, drawn as two lines in the plane of dir and side.</summary>
    protected void AddArrow(Point3d tip, Vector3d dir, Vector3d side)
    {
      dir.Unitize(); side.Unitize();
      var back = tip - dir * (0.5 * Size);
      Lines.Add(new Line(tip, back + side * (0.15 * Size)));
      Lines.Add(new Line(tip, back - side * (0.15 * Size)));
    }

    /// <summary>A measured line from a to b with arrows at both ends.</summary>
    protected void AddDimensionLine(Point3d a, Point3d b, Vector3d side)
    {
      Lines.Add(new Line(a, b));
      AddArrow(a, a - b, side);
      AddArrow(b, b - a, side);
    }

    /// <summary>Any unit vector perpendicular to v, in the world XY plane where it can be.</summary>
    protected static Vector3d Perpendicular(Vector3d v)
    {
      var p = Vector3d.CrossProduct(Vector3d.ZAxis, v);
      if (!p.Unitize()) { p = Vector3d.Zero; p.PerpendicularTo(v); p.Unitize(); }
      return p;
    }

    public BoundingBox BoundingBox
    {
      get
      {
        var box = BoundingBox.Empty;
        foreach (var l in Lines) box.Union(l.BoundingBox);
        foreach (var a in Arcs) box.Union(a.BoundingBox());
        foreach (var t in Texts) box.Union(t.BoundingBox);
        return box;
      }
    }

    public void Remap(Plane fromPlane, Plane toPlane)
    {
      var x = Transform.PlaneToPlane(fromPlane, toPlane);
      for (int i = 0; i < Lines.Count; i++) { var l = Lines[i]; l.Transform(x); Lines[i] = l; }
      for (int i = 0; i < Arcs.Count; i++) { var a = Arcs[i]; a.Transform(x); Arcs[i] = a; }
      foreach (var t in Texts) { var p = t.TextPlane; p.Transform(x); t.TextPlane = p; }
    }

    public void Draw(DisplayPipeline display, RhinoViewport viewport, Color color)
    {
      foreach (var l in Lines) display.DrawLine(l, color, 1);
      foreach (var a in Arcs) display.DrawArc(a, color);
      foreach (var t in Texts) display.Draw3dText(t, color);
    }

    /// <summary>Bakes the texts as text objects and the lines and arcs as curves; the id given back is the first text's.</summary>
    public bool BakeGeometry(RhinoDoc doc, ObjectAttributes att, out Guid obj_guid)
    {
      obj_guid = Guid.Empty;
      if (doc == null || Texts.Count == 0) return false;
      foreach (var t in Texts)
      {
        var id = doc.Objects.AddText(t, att);
        if (obj_guid == Guid.Empty) obj_guid = id;
      }
      foreach (var l in Lines) doc.Objects.AddLine(l, att);
      foreach (var a in Arcs) doc.Objects.AddCurve(new ArcCurve(a), att);
      return obj_guid != Guid.Empty;
    }
  }

  /// <summary>A leader from a marked point (the line's start) to text at the line's end; {0},{1},{2} are the point's X, Y and Z.</summary>
  public class MarkerDimension : Dimension
  {
    public MarkerDimension(Line line, string text, double size) : base(size)
    {
      var dir = line.Direction;
      Lines.Add(line);
      if (dir.Length > RhinoMath.ZeroTolerance) AddArrow(line.From, -dir, Perpendicular(dir));
      var p = line.From;
      AddText(Format(text, p.X, p.Y, p.Z), line.To + (dir.Length > 0 ? dir / dir.Length : Vector3d.Zero) * (0.3 * Size * (text?.Length ?? 0) + 0.5 * Size), Vector3d.XAxis, Vector3d.YAxis);
    }
  }

  /// <summary>The length of a line ({0}), drawn on it with arrows and the text above its middle.</summary>
  public class LineDimension : Dimension
  {
    public LineDimension(Line line, string text, double size) : base(size)
    {
      var side = Perpendicular(line.Direction);
      AddDimensionLine(line.From, line.To, side);
      AddText(Format(text, line.Length), line.PointAt(0.5) + side * Size, line.Direction, side);
    }
  }

  /// <summary>The distance of A and B ({0}) in a plane, drawn parallel to AB at an offset, with extension lines.</summary>
  public class AlignedDimension : Dimension
  {
    public AlignedDimension(Plane plane, Point3d a, Point3d b, double offset, string text, double size) : base(size)
    {
      Point3d pa = plane.ClosestPoint(a), pb = plane.ClosestPoint(b);
      var dir = pb - pa;
      var side = Vector3d.CrossProduct(plane.ZAxis, dir);
      if (!side.Unitize()) side = plane.YAxis;
      Point3d da = pa + side * offset, db = pb + side * offset;
      Lines.Add(new Line(a, da + side * (0.2 * Size * Math.Sign(offset))));
      Lines.Add(new Line(b, db + side * (0.2 * Size * Math.Sign(offset))));
      AddDimensionLine(da, db, side);
      AddText(Format(text, pa.DistanceTo(pb)), 0.5 * (da + db) + side * Size, dir, side);
    }
  }

  /// <summary>The distance of A and B projected onto a line ({0}), drawn on the line with extension lines from the points.</summary>
  public class LinearDimension : Dimension
  {
    public LinearDimension(Point3d a, Point3d b, Line line, string text, double size) : base(size)
    {
      Point3d pa = line.ClosestPoint(a, false), pb = line.ClosestPoint(b, false);
      var side = a - pa;
      if (!side.Unitize()) side = Perpendicular(line.Direction);
      Lines.Add(new Line(a, pa));
      Lines.Add(new Line(b, pb));
      AddDimensionLine(pa, pb, side);
      AddText(Format(text, pa.DistanceTo(pb)), 0.5 * (pa + pb) - side * Size, line.Direction, side);
    }
  }

  /// <summary>Running distances along a line: each point's projection is labelled with its distance ({0}) from the first one.</summary>
  public class SerialDimension : Dimension
  {
    public SerialDimension(Line line, List<Point3d> points, string text, double size) : base(size)
    {
      if (points.Count == 0) return;
      var dir = line.Direction; dir.Unitize();
      var side = Perpendicular(dir);
      var proj = points.Select(p => line.ClosestPoint(p, false)).ToList();
      var along = proj.Select(p => (p - proj[0]) * dir).ToList();
      Lines.Add(new Line(proj[0] + dir * along.Min(), proj[0] + dir * along.Max()));
      for (int i = 0; i < proj.Count; i++)
      {
        Lines.Add(new Line(points[i], proj[i]));
        Lines.Add(new Line(proj[i] - side * (0.25 * Size), proj[i] + side * (0.25 * Size)));
        AddText(Format(text, along[i]), proj[i] + side * Size, dir, side);
      }
    }
  }

  /// <summary>An angle ({0}, in degrees) drawn as an arc with its text outside the arc's middle.</summary>
  public class AngleDimension : Dimension
  {
    /// <summary>The angle at a centre from A to B; reflex gives the larger one.</summary>
    public AngleDimension(Point3d center, Point3d a, Point3d b, string text, double size, bool reflex) : base(size)
    {
      Vector3d va = a - center, vb = b - center;
      var plane = new Plane(center, va, vb);
      if (!plane.IsValid) return;
      double angle = Vector3d.VectorAngle(va, vb);
      double radius = Math.Min(va.Length, vb.Length);
      if (reflex) { angle = 2 * Math.PI - angle; plane.ZAxis = -plane.ZAxis; plane.YAxis = -plane.YAxis; }
      Lines.Add(new Line(center, a));
      Lines.Add(new Line(center, b));
      Build(new Arc(plane, radius, angle), text);
    }

    /// <summary>The angle along a circle from A to B, both projected onto it.</summary>
    public AngleDimension(Circle circle, Point3d a, Point3d b, string text, double size) : base(size)
    {
      if (!circle.IsValid) return;
      circle.ClosestParameter(a, out double ta);
      circle.ClosestParameter(b, out double tb);
      double angle = tb - ta;
      while (angle <= 0) angle += 2 * Math.PI;
      Lines.Add(new Line(a, circle.PointAt(ta)));
      Lines.Add(new Line(b, circle.PointAt(tb)));
      Build(new Arc(circle, new Interval(ta, ta + angle)), text);
    }

    /// <summary>The angle of an arc, drawn on a concentric arc pushed out by the offset.</summary>
    public AngleDimension(Arc arc, double offset, string text, double size) : base(size)
    {
      if (!arc.IsValid) return;
      var outer = arc;
      outer.Radius = arc.Radius + offset;
      Lines.Add(new Line(arc.StartPoint, outer.StartPoint));
      Lines.Add(new Line(arc.EndPoint, outer.EndPoint));
      Build(outer, text);
    }

    void Build(Arc arc, string text)
    {
      if (!arc.IsValid) return;
      Arcs.Add(arc);
      Vector3d n = arc.Plane.ZAxis, ts = arc.TangentAt(arc.StartAngle), te = arc.TangentAt(arc.EndAngle);
      AddArrow(arc.StartPoint, -ts, Vector3d.CrossProduct(n, ts));
      AddArrow(arc.EndPoint, te, Vector3d.CrossProduct(n, te));
      var mid = arc.MidPoint;
      var outward = mid - arc.Center; outward.Unitize();
      AddText(Format(text, RhinoMath.ToDegrees(arc.Angle)), mid + outward * Size, arc.TangentAt(arc.AngleDomain.Mid), outward);
    }
  }

  /// <summary>An arrow head along a line, placed at its middle, that turns to face the view as it is drawn.</summary>
  public class RotatingArrow
  {
    private readonly Line _line;
    private readonly double _size;
    private readonly bool _skips;

    /// <summary>The head points to the line's start; skips marks an arrow that skips invalid points.</summary>
    public RotatingArrow(Line line, double size, bool skips)
    {
      _line = line;
      _size = size;
      _skips = skips;
    }

    /// <summary>Draws the head of the given size, its wings in the view plane; a skipping arrow gets a second head behind the first.</summary>
    public void Draw(DisplayPipeline pipeline, RhinoViewport viewport, Color color, double size)
    {
      if (size <= 0) size = _size;
      var dir = _line.From - _line.To;
      if (!dir.Unitize()) return;
      if (!viewport.GetFrustumNearPlane(out var view)) view = Plane.WorldXY;
      var side = Vector3d.CrossProduct(view.ZAxis, dir);
      if (!side.Unitize()) { side = Vector3d.Zero; side.PerpendicularTo(dir); side.Unitize(); }
      int heads = _skips ? 2 : 1;
      for (int i = 0; i < heads; i++)
      {
        var tip = _line.PointAt(0.5) + dir * (0.5 * size - i * 0.6 * size);
        var back = tip - dir * size;
        pipeline.DrawLine(new Line(tip, back + side * (0.35 * size)), color, 1);
        pipeline.DrawLine(new Line(tip, back - side * (0.35 * size)), color, 1);
      }
    }
  }
}
