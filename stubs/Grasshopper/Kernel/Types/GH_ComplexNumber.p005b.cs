// Stand-in for the host SDK: a complex number goo and parameter (until the math types' own file lands).
using System;
using GH_IO.Serialization;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;

namespace Grasshopper.Kernel.Types
{
    public partial class GH_ComplexNumber : GH_Goo<Complex>, IGH_QuickCast
    {
        public GH_ComplexNumber() { }
        public GH_ComplexNumber(Complex c) : base(c) { }
        public override bool IsValid => !double.IsNaN(m_value.Real) && !double.IsNaN(m_value.Imaginary);
        public override string TypeName => "Complex";
        public override string TypeDescription => "A complex number";
        public override IGH_Goo Duplicate() => new GH_ComplexNumber(m_value);
        public override string ToString() => GH_Format.FormatDouble(m_value.Real) + (m_value.Imaginary < 0 ? "-" : "+") + GH_Format.FormatDouble(Math.Abs(m_value.Imaginary)) + "i";
        public GH_QuickCastType QC_Type => GH_QuickCastType._complex;
        public override double QC_Num() => m_value.Imaginary == 0 ? m_value.Real : throw new InvalidCastException("A complex number is no real number");
        public override Complex QC_Complex() => m_value;
        public override bool Write(GH_IWriter writer) { writer.SetDouble("re", m_value.Real); writer.SetDouble("im", m_value.Imaginary); return true; }
        public override bool Read(GH_IReader reader) { m_value = new Complex(reader.GetDouble("re"), reader.GetDouble("im")); return true; }
    }
}

namespace Grasshopper.Kernel.Parameters
{
    public partial class Param_Complex : GH_PersistentParam<GH_ComplexNumber>
    {
        public Param_Complex() : base("Complex", "Complex", "Contains a collection of complex numbers", "Params", "Primitive") { }
        public override Guid ComponentGuid => new Guid("476c0cf8-bc3c-4f1c-a61a-6e91e1f8b91e");
    }
}

namespace Grasshopper.Kernel
{
    public abstract partial class GH_Component
    {
        public abstract partial class GH_ParamManager
        {
            public int AddComplexNumberParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Complex(), name, nickname, description, access, new object[0]);
        }
    }
}
