// Stand-in for the host SDK's goo: type ids, proxies, and the mesh, curve, rectangle and box goo the field part uses.
using System;
using System.Linq;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Types
{
    public partial interface IGH_GooProxy { }

    public static partial class GH_TypeLib
    {
        public static readonly Guid id_string = typeof(string).GUID;
        public static readonly Guid id_gh_string = typeof(GH_String).GUID;
    }

    public partial class GH_Mesh : GH_Goo<Mesh>
    {
        public GH_Mesh() { }
        public GH_Mesh(Mesh m) : base(m) { }
        public override bool IsValid => m_value != null;
        public override string TypeName => "Mesh";
        public override string TypeDescription => "A polygon mesh";
        public override IGH_Goo Duplicate() => new GH_Mesh(m_value);
        public override string ToString() => m_value == null ? "Null Mesh" : $"Mesh (V:{m_value.Vertices.Count} F:{m_value.Faces.Count} C:{m_value.VertexColors.Count})";
    }

    public partial class GH_Curve : GH_Goo<Curve>
    {
        public GH_Curve() { }
        public GH_Curve(Curve c) : base(c) { }
        public override bool IsValid => m_value != null;
        public override string TypeName => "Curve";
        public override string TypeDescription => "A curve";
        public override IGH_Goo Duplicate() => new GH_Curve(m_value);
        public override string ToString() => m_value == null ? "Null Curve" : $"Curve from {m_value.PointAtStart} to {m_value.PointAtEnd}";
        public override bool CastFrom(object source)
        {
            if (source is Polyline pl) { m_value = new PolylineCurve(pl); return true; }
            return base.CastFrom(source);
        }
    }

    public partial class GH_Rectangle : GH_Goo<Rectangle3d>
    {
        public GH_Rectangle() { }
        public GH_Rectangle(Rectangle3d r) : base(r) { }
        public override bool IsValid => m_value.IsValid;
        public override string TypeName => "Rectangle";
        public override string TypeDescription => "A rectangle";
        public override IGH_Goo Duplicate() => new GH_Rectangle(m_value);
        public override string ToString() => $"Rectangle (W:{GH_Format.FormatDouble(m_value.Width)} H:{GH_Format.FormatDouble(m_value.Height)})";
        /// <summary>Text: two opposite corners "x0,y0,z0,x1,y1,z1" in a plane parallel to world XY.</summary>
        public override bool CastFrom(object source)
        {
            var n = source is GH_String s ? GH_Format.ParseNumbers(s.Value) : source is string t ? GH_Format.ParseNumbers(t) : null;
            if (n == null || n.Length != 6) return base.CastFrom(source);
            var a = new Point3d(n[0], n[1], n[2]);
            m_value = new Rectangle3d(new Plane(a, Vector3d.XAxis, Vector3d.YAxis), a, new Point3d(n[3], n[4], n[5]));
            return true;
        }
    }

    public partial class GH_Box : GH_Goo<Box>
    {
        public GH_Box() { }
        public GH_Box(Box b) : base(b) { }
        public override bool IsValid => m_value.IsValid;
        public override string TypeName => "Box";
        public override string TypeDescription => "A box";
        public override IGH_Goo Duplicate() => new GH_Box(m_value);
        public override string ToString() => $"Box {m_value.BoundingBox}";
        /// <summary>Text: two opposite corners "x0,y0,z0,x1,y1,z1" of a world-aligned box.</summary>
        public override bool CastFrom(object source)
        {
            var n = source is GH_String s ? GH_Format.ParseNumbers(s.Value) : source is string t ? GH_Format.ParseNumbers(t) : null;
            if (n == null || n.Length != 6) return base.CastFrom(source);
            m_value = new Box(new BoundingBox(new[] { new Point3d(n[0], n[1], n[2]), new Point3d(n[3], n[4], n[5]) }));
            return true;
        }
    }
}
