// Stand-in for the host SDK: a matrix value, its parameter and registration.
using System;
using System.Linq;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Types
{
    public partial class GH_Matrix : GH_Goo<Matrix>, IGH_QuickCast
    {
        public GH_Matrix() { }
        public GH_Matrix(Matrix m) : base(m) { }
        public static Matrix CloneMatrix(Matrix m) => m?.Duplicate();
        public override bool IsValid => m_value != null;
        public override string TypeName => "Matrix";
        public override string TypeDescription => "A matrix of numbers";
        public override IGH_Goo Duplicate() => new GH_Matrix(CloneMatrix(m_value));
        public override string ToString() => m_value == null ? "Null matrix" : $"Matrix {m_value.RowCount}x{m_value.ColumnCount} {{"
            + string.Join("; ", Enumerable.Range(0, m_value.RowCount).Select(i => string.Join(", ", Enumerable.Range(0, m_value.ColumnCount).Select(j => GH_Format.FormatDouble(m_value[i, j]))))) + "}";
        // a matrix has no quick-cast kind of its own; it compares by its text
        public GH_QuickCastType QC_Type => GH_QuickCastType.text;
    }
}

namespace Grasshopper.Kernel.Parameters
{
    public partial class Param_Matrix : GH_PersistentParam<GH_Matrix>
    {
        public Param_Matrix() : base("Matrix", "Matrix", "Contains a collection of matrices", "Params", "Primitive") { }
        public override Guid ComponentGuid => new Guid("bd4a8a18-a3cc-40ba-965b-3be91fee563b");
    }
}

namespace Grasshopper.Kernel
{
    public abstract partial class GH_Component
    {
        public abstract partial class GH_ParamManager
        {
            public int AddMatrixParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Matrix(), name, nickname, description, access, new object[0]);
        }
    }
}
