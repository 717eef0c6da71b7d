// Stand-in for the host SDK's standard parameters: each holds one goo type.
using System;
using Grasshopper.Kernel.Types;

namespace Grasshopper.Kernel.Parameters
{
    public partial class Param_GenericObject : GH_PersistentParam<IGH_Goo>
    {
        public Param_GenericObject() : base("Generic Data", "Data", "Contains a collection of generic data", "Params", "Primitive") { }
        public override Guid ComponentGuid => new Guid("46e7a862-e76d-41c1-834f-7ceb7564f2f8");
    }

    public partial class Param_String : GH_PersistentParam<GH_String>
    {
        public Param_String() : base("Text", "Txt", "Contains a collection of text fragments", "Params", "Primitive") { }
        public override Guid ComponentGuid => new Guid("28afcd1e-f35c-4cfc-8076-aa0cf821130a");
    }

    public partial class Param_FilePath : GH_PersistentParam<GH_String>
    {
        public Param_FilePath() : base("File Path", "File", "Contains a collection of file paths", "Params", "Primitive") { }
        public override Guid ComponentGuid => new Guid("3c8dcda9-2802-4f6a-99af-dfe1d7b5c7b5");
        public string FileFilter { get; set; }
        /// <summary>The host watches such files and re-solves on change; the stand-in keeps the setting only.</summary>
        public bool ExpireOnFileEvent { get; set; }
    }

    public partial class Param_Number : GH_PersistentParam<GH_Number>
    {
        public Param_Number() : base("Number", "Num", "Contains a collection of floating point numbers", "Params", "Primitive") { }
        public override Guid ComponentGuid => new Guid("b1621096-c2b2-4843-9b35-789c87574c82");
    }

    public partial class Param_Integer : GH_PersistentParam<GH_Integer>
    {
        public Param_Integer() : base("Integer", "Int", "Contains a collection of integer numbers", "Params", "Primitive") { }
        public override Guid ComponentGuid => new Guid("75b4d7f9-6334-4f5b-b69b-fff691bda953");
    }

    public partial class Param_Boolean : GH_PersistentParam<GH_Boolean>
    {
        public Param_Boolean() : base("Boolean", "Bool", "Contains a collection of boolean values", "Params", "Primitive") { }
        public override Guid ComponentGuid => new Guid("99e2e167-ef94-46a4-a2a0-176543c3bc08");
    }

    public partial class Param_Point : GH_PersistentParam<GH_Point>
    {
        public Param_Point() : base("Point", "Pt", "Contains a collection of three-dimensional points", "Params", "Geometry") { }
        public override Guid ComponentGuid => new Guid("ca4d92de-342c-4398-8cb4-fc210be08376");
    }

    public partial class Param_Vector : GH_PersistentParam<GH_Vector>
    {
        public Param_Vector() : base("Vector", "Vec", "Contains a collection of three-dimensional vectors", "Params", "Geometry") { }
        public override Guid ComponentGuid => new Guid("9756cc93-cd4c-450b-a870-84587e29ee41");
    }

    public partial class Param_Line : GH_PersistentParam<GH_Line>
    {
        public Param_Line() : base("Line", "Ln", "Contains a collection of line segments", "Params", "Geometry") { }
        public override Guid ComponentGuid => new Guid("6f872759-4855-4090-b25b-e0e788978aac");
    }

    public partial class Param_Plane : GH_PersistentParam<GH_Plane>
    {
        public Param_Plane() : base("Plane", "Pln", "Contains a collection of three-dimensional axis-systems", "Params", "Geometry") { }
        public override Guid ComponentGuid => new Guid("eae4d49f-7b88-498f-af7a-67d870ecd7b0");
    }

    public partial class Param_Interval : GH_PersistentParam<GH_Interval>
    {
        public Param_Interval() : base("Domain", "Dom", "Contains a collection of one-dimensional domains", "Params", "Primitive") { }
        public override Guid ComponentGuid => new Guid("e6d539e3-7c1a-400d-a8a0-30a76ae32548");
    }

    public partial class Param_Colour : GH_PersistentParam<GH_Colour>
    {
        public Param_Colour() : base("Colour", "Col", "Contains a collection of colours", "Params", "Primitive") { }
        public override Guid ComponentGuid => new Guid("6cb83fb2-980f-4a20-ba9f-f500c09baf91");
    }
}
