// Stand-in for the host SDK: a display material goo and its parameter (the shader parameter).
using System;
using Grasshopper.Kernel.Types;
using Rhino.Display;

namespace Grasshopper.Kernel.Types
{
    public partial class GH_Material : GH_Goo<DisplayMaterial>
    {
        public GH_Material() { }
        public GH_Material(DisplayMaterial material) : base(material) { }
        public override bool IsValid => m_value != null;
        public override string TypeName => "Material";
        public override string TypeDescription => "A display material";
        public override IGH_Goo Duplicate() => new GH_Material(m_value);
        static string Argb(System.Drawing.Color c) => $"{c.A},{c.R},{c.G},{c.B}";
        public override string ToString() => m_value == null ? "Null material" :
            $"Material (diffuse {Argb(m_value.Diffuse)}, specular {Argb(m_value.Specular)}, emission {Argb(m_value.Emission)}, shine {GH_Format.FormatDouble(m_value.Shine)}, transparency {GH_Format.FormatDouble(m_value.Transparency)})";
    }
}

namespace Grasshopper.Kernel.Parameters
{
    public partial class Param_OGLShader : GH_PersistentParam<GH_Material>
    {
        public Param_OGLShader() : base("Shader", "Shader", "Contains a collection of display materials", "Params", "Primitive") { }
        public override Guid ComponentGuid => new Guid("9a5aa4e9-2f71-4f9c-8f1b-0d5f6a2c8e11");
    }
}
