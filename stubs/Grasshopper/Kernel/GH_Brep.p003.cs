// Stand-in for the host SDK: boundary representations as goo, and the plane preview.
using System.Drawing;
using Grasshopper.Kernel.Types;
using Rhino.Display;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Types
{
    public partial class GH_Brep : GH_GeometricGoo<Brep>
    {
        public GH_Brep() { }
        public GH_Brep(Brep brep) : base(brep) { }
        public override bool IsValid => m_value != null && m_value.IsValid;
        public override string TypeName => "Brep";
        public override string TypeDescription => "Boundary representation surface or solid";
        public override string ToString() => m_value == null ? "Null Brep" : (m_value.IsSolid ? "Closed" : "Open") + " Brep";
        public override BoundingBox Boundingbox => m_value?.GetBoundingBox(true) ?? BoundingBox.Empty;
        public override IGH_GeometricGoo DuplicateGeometry() => new GH_Brep((Brep)m_value?.Duplicate());
        public override BoundingBox GetBoundingBox(Transform xform) => m_value?.GetBoundingBox(xform) ?? BoundingBox.Empty;
        public override IGH_GeometricGoo Transform(Transform xform)
        {
            var b = (Brep)m_value?.Duplicate();
            return b != null && b.Transform(xform) ? new GH_Brep(b) : null;
        }
        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo && !(source is GH_Brep)) source = goo.ScriptVariable();
            switch (source)
            {
                case GH_Brep g: m_value = g.Value; return true;
                case Brep b: m_value = b; return true;
                case Surface s: m_value = Brep.CreateFromSurface(s); return m_value != null;
                case Box x: m_value = Brep.CreateFromBox(x); return m_value != null;
            }
            return false;
        }
    }

    public partial class GH_Plane
    {
        /// <summary>Draws a plane as its two axes and the grid square around the origin.</summary>
        public static void DrawPlane(DisplayPipeline display, Plane plane)
        {
            display.DrawLine(new Line(plane.Origin, plane.Origin + plane.XAxis), Color.Red);
            display.DrawLine(new Line(plane.Origin, plane.Origin + plane.YAxis), Color.Green);
        }
    }
}
