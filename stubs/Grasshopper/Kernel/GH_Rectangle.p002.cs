// Stand-in for the host SDK: rectangles as goo, their parameter and its registration.
using System;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Types
{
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
}

namespace Grasshopper.Kernel.Parameters
{
    public partial class Param_Rectangle : GH_PersistentParam<GH_Rectangle>
    {
        public Param_Rectangle() : base("Rectangle", "Rec", "Contains a collection of rectangles", "Params", "Geometry") { }
        public override Guid ComponentGuid => new Guid("83da014b-a550-4bf5-89ff-16e54225bd5d");
    }
}

namespace Grasshopper.Kernel
{
    public abstract partial class GH_Component
    {
        public abstract partial class GH_ParamManager
        {
            public int AddRectangleParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Rectangle(), name, nickname, description, access, new object[0]);
        }
    }
}
