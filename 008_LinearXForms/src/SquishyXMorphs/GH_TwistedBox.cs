/*
 * A Grasshopper geometry wrapper around eight corner points that need not form a rectangular box.
 * PointAt maps a normalized (u, v, w) into the deformed volume. Transforms, morphs and duplicates
 * copy the corner array and then move each corner, while casts fill the corners from boxes or from
 * a geometry's bounding box. The corners are drawn as twelve edges, baked as a brep, and stored as
 * 24 doubles.
 */
using System;
using System.Linq;
using GH_IO.Serialization;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Rhino;
using Rhino.Collections;
using Rhino.DocObjects;
using Rhino.Geometry;

namespace SquishyXMorphs
{
  /// <summary>
  /// A box given by eight free corners: 0 to 3 the bottom face at normalized (0,0), (1,0), (1,1),
  /// (0,1), and 4 to 7 the top face in the same order, corner k + 4 above corner k.
  /// </summary>
  public class GH_TwistedBox : GH_GeometricGoo<Point3d[]>
  {
    /// <summary>
    /// Eight default points give Corner and Set an array to index into before any cast.
    /// </summary>
    public GH_TwistedBox() { m_value = new Point3d[8]; }
    public GH_TwistedBox(Point3dList corners) : this() { Set(corners); }
    /// <summary>
    /// The clone keeps the new box from sharing its array with the source.
    /// </summary>
    GH_TwistedBox(Point3d[] corners) { m_value = (Point3d[])corners.Clone(); }

    public void Corner(int index, Point3d point) { m_value[index] = point; }
    /// <summary>
    /// Only the first eight points of the list are used.
    /// </summary>
    public void Set(Point3dList corners) { for (int i = 0; i < 8; i++) m_value[i] = corners[i]; }

    /// <summary>Trilinear blend of the corners at the normalized box coordinate (u, v, w).</summary>
    public Point3d PointAt(double u, double v, double w)
    {
      var c = m_value;
      // Face(o) blends the four corners that start at index o. For example, u = 1 and v = 0 give
      // c[o + 1], and (0.5, 0.5, 0.5) gives the average of all eight corners.
      Point3d Face(int o) =>
        (1 - u) * (1 - v) * c[o] + u * (1 - v) * c[o + 1] + u * v * c[o + 2] + (1 - u) * v * c[o + 3];
      return (1 - w) * Face(0) + w * Face(4);
    }

    /// <summary>Valid when every corner is set and the corners span some volume.</summary>
    public override bool IsValid => m_value.All(p => p.IsValid) && Boundingbox.Volume > 0;
    public override string TypeName => "Twisted Box";
    public override string TypeDescription => "A box defined by eight corners";
    public override string ToString() => IsValid ? "Twisted Box (" + string.Join("; ", m_value.Select(p => new GH_Point(p).ToString())) + ")" : "Invalid Twisted Box";

    /// <summary>
    /// The box is the world-aligned bounds of the eight corners.
    /// </summary>
    public override BoundingBox Boundingbox => new BoundingBox(m_value);
    public BoundingBox ClippingBox => Boundingbox;
    /// <summary>
    /// Each lambda parameter is a copy of a Point3d struct, so transforming it leaves the stored
    /// corners unchanged.
    /// </summary>
    public override BoundingBox GetBoundingBox(Transform xform) => new BoundingBox(m_value.Select(p => { p.Transform(xform); return p; }));
    public override IGH_GeometricGoo DuplicateGeometry() => new GH_TwistedBox(m_value);
    public override IGH_GeometricGoo Transform(Transform xform)
    {
      var box = new GH_TwistedBox(m_value);
      // Array elements are variables, so Transform changes the copied box's corners in place.
      for (int i = 0; i < 8; i++) box.m_value[i].Transform(xform);
      return box;
    }
    public override IGH_GeometricGoo Morph(SpaceMorph xmorph)
    {
      var box = new GH_TwistedBox(m_value);
      for (int i = 0; i < 8; i++) box.m_value[i] = xmorph.MorphPoint(m_value[i]);
      return box;
    }

    /// <summary>A box, a bounding box, another twisted box, or the world bounding box of any geometry.</summary>
    public override bool CastFrom(object source)
    {
      switch (source)
      {
        case GH_TwistedBox t: m_value = (Point3d[])t.m_value.Clone(); return true;
        case Box b: return SetCorners(b.GetCorners());
        case BoundingBox bb: return SetCorners(bb.GetCorners());
        // Geometry that casts to a Box keeps its oriented corners. Otherwise the world bounding
        // box is used, which drops any rotation.
        case IGH_GeometricGoo g: return g.CastTo(out Box box) ? SetCorners(box.GetCorners()) : SetCorners(g.Boundingbox.GetCorners());
      }
      // Other sources are converted with GH_Convert and, if the result is geometry, are retried
      // through the geometry case above.
      var goo = GH_Convert.ToGoo(source);
      return goo is IGH_GeometricGoo && CastFrom(goo);
    }
    bool SetCorners(Point3d[] corners)
    {
      if (corners == null || corners.Length != 8) return false;
      // The given array is stored directly, without a copy.
      m_value = corners;
      return true;
    }

    /// <summary>
    /// Brep.CreateFromBox can return null, and BakeGeometry checks for that.
    /// </summary>
    public Brep ToBRep() => Brep.CreateFromBox(m_value);

    public void DrawViewportWires(GH_PreviewWireArgs args)
    {
      // Each pass draws one bottom edge, the top edge above it and the vertical edge at corner i.
      // The (i + 1) % 4 wraps corner 3 back to corner 0.
      for (int i = 0; i < 4; i++)
      {
        args.Pipeline.DrawLine(m_value[i], m_value[(i + 1) % 4], args.Color, args.Thickness);
        args.Pipeline.DrawLine(m_value[i + 4], m_value[(i + 1) % 4 + 4], args.Color, args.Thickness);
        args.Pipeline.DrawLine(m_value[i], m_value[i + 4], args.Color, args.Thickness);
      }
    }

    public bool BakeGeometry(RhinoDoc doc, ObjectAttributes att, out Guid obj_guid)
    {
      var brep = ToBRep();
      // Guid.Empty marks a failed brep or a failed add, and the return value follows it.
      obj_guid = brep == null ? Guid.Empty : doc.Objects.AddBrep(brep, att);
      return obj_guid != Guid.Empty;
    }

    public override bool Write(GH_IWriter writer)
    {
      // Item i holds coordinate i % 3 of corner i / 3. For example, items 0 to 2 are corner 0's x,
      // y and z, and item 23 is corner 7's z.
      for (int i = 0; i < 24; i++) writer.SetDouble("Corner", i, m_value[i / 3][i % 3]);
      return true;
    }
    public override bool Read(GH_IReader reader)
    {
      m_value = new Point3d[8];
      // A fresh array is filled in the same 24-item layout that Write uses.
      for (int i = 0; i < 24; i++) m_value[i / 3][i % 3] = reader.GetDouble("Corner", i);
      return true;
    }
  }
}
