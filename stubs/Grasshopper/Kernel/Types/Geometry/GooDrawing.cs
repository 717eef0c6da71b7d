// Stand-in for the host SDK: what geometric goo does beyond measuring and moving: morphs, casts to the
// geometry library's freeform types, drawing through the display stand-in and baking into the document stand-in.
using System;
using System.Linq;
using Rhino;
using Rhino.DocObjects;
using Rhino.Geometry;

namespace Grasshopper.Kernel
{
    /// <summary>Data that can add itself to a document.</summary>
    public partial interface IGH_BakeAwareData
    {
        bool BakeGeometry(RhinoDoc doc, ObjectAttributes att, out Guid obj_guid);
    }
}

namespace Grasshopper.Kernel.Types
{
    public partial interface IGH_GeometricGoo
    {
        IGH_GeometricGoo Morph(SpaceMorph xmorph);
    }

    /// <summary>Shapes morph and cast as the freeform geometry they stand for; drawing and baking go through that geometry too.</summary>
    public abstract partial class GH_GeometricGoo<T> : IGH_PreviewData, IGH_BakeAwareData
    {
        public virtual IGH_GeometricGoo Morph(SpaceMorph xmorph) => Freeform.Goo(GH_Convert.ToGeometryBase(this))?.Morph(xmorph);

        public override bool CastTo<Q>(ref Q target)
        {
            if (base.CastTo(ref target)) return true;
            if (!typeof(GeometryBase).IsAssignableFrom(typeof(Q)) || !(GH_Convert.ToGeometryBase(this) is Q g)) return false;
            target = g;
            return true;
        }

        public virtual BoundingBox ClippingBox => Boundingbox;
        public virtual void DrawViewportWires(GH_PreviewWireArgs args)
        {
            switch (GH_Convert.ToGeometryBase(this))
            {
                case Curve c: args.Pipeline.DrawCurve(c, args.Color, args.Thickness); break;
                case Rhino.Geometry.Point p: args.Pipeline.DrawPoint(p.Location, args.Color); break;
                case Brep b: foreach (var e in b.Edges) args.Pipeline.DrawCurve(e.EdgeCurve, args.Color, args.Thickness); break;
                case Mesh m: args.Pipeline.DrawMeshWires(m, args.Color); break;
            }
        }
        public virtual void DrawViewportMeshes(GH_PreviewMeshArgs args)
        {
            var g = GH_Convert.ToGeometryBase(this);
            var mesh = g as Mesh;
            if (g is Brep b) { mesh = new Mesh(); mesh.Append(Mesh.CreateFromBrep(b, MeshingParameters.Coarse)); }
            if (mesh != null) args.Pipeline.DrawMeshShaded(mesh, args.Material);
        }

        public virtual bool BakeGeometry(RhinoDoc doc, ObjectAttributes att, out Guid obj_guid)
        {
            var g = GH_Convert.ToGeometryBase(this);
            obj_guid = g == null || doc == null ? Guid.Empty : doc.Objects.Add(g, att);
            return obj_guid != Guid.Empty;
        }
    }

    public partial class GH_Point { public override IGH_GeometricGoo Morph(SpaceMorph xmorph) => new GH_Point(xmorph.MorphPoint(m_value)); }
    /// <summary>A vector has no place to be morphed at: it stays.</summary>
    public partial class GH_Vector { public override IGH_GeometricGoo Morph(SpaceMorph xmorph) => DuplicateGeometry(); }
    public partial class GH_Plane
    {
        public override IGH_GeometricGoo Morph(SpaceMorph xmorph) { var p = m_value; return xmorph.Morph(ref p) ? new GH_Plane(p) : null; }
        public override void DrawViewportWires(GH_PreviewWireArgs args) => DrawPlane(args.Pipeline, m_value);
        /// <summary>Draws a plane as its two axes.</summary>
        public static void DrawPlane(Rhino.Display.DisplayPipeline display, Plane plane)
        {
            // Draws just the X axis in red and the Y axis in green, each as long as its axis
            // vector; the SDK's plane preview also draws a grid around the origin.
            display.DrawLine(new Line(plane.Origin, plane.Origin + plane.XAxis), System.Drawing.Color.Red);
            display.DrawLine(new Line(plane.Origin, plane.Origin + plane.YAxis), System.Drawing.Color.Green);
        }
    }

    /// <summary>Curves bend as NURBS, Breps face by face as NURBS surfaces (trims are not kept), meshes vertex by vertex.</summary>
    public partial class GH_Curve
    {
        public override IGH_GeometricGoo Morph(SpaceMorph xmorph)
        {
            var c = m_value?.ToNurbsCurve();
            return c != null && xmorph.Morph(c) ? new GH_Curve(c) : null;
        }
    }
    public partial class GH_Surface { public override IGH_GeometricGoo Morph(SpaceMorph xmorph) { var b = Freeform.Morphed(m_value, xmorph); return b == null ? null : new GH_Surface(b); } }
    public partial class GH_Brep { public override IGH_GeometricGoo Morph(SpaceMorph xmorph) { var b = Freeform.Morphed(m_value, xmorph); return b == null ? null : new GH_Brep(b); } }
    public partial class GH_Mesh
    {
        public override IGH_GeometricGoo Morph(SpaceMorph xmorph)
        {
            var m = m_value?.DuplicateMesh();
            return m != null && xmorph.Morph(m) ? new GH_Mesh(m) : null;
        }
    }

    static partial class Freeform
    {
        internal static IGH_GeometricGoo Goo(GeometryBase g)
        {
            switch (g)
            {
                case Curve c: return new GH_Curve(c);
                case Brep b: return new GH_Brep(b);
                case Mesh m: return new GH_Mesh(m);
                case Rhino.Geometry.Point p: return new GH_Point(p.Location);
            }
            return null;
        }

        internal static Brep Morphed(Brep b, SpaceMorph xmorph)
        {
            if (b == null) return null;
            var r = new Brep();
            foreach (var f in b.Faces)
            {
                var s = f.ToNurbsSurface();
                if (s == null || !xmorph.Morph(s)) return null;
                r.Append(Brep.CreateFromSurface(s));
            }
            return r;
        }
    }
}
