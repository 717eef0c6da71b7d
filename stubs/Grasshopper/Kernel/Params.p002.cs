// Stand-in for the host SDK's parameters: prompts, angle and named-value settings, and the mesh, curve, rectangle and box parameters.
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;

namespace Grasshopper.Kernel
{
    public enum GH_GetterResult { success, accept, cancel }

    public abstract partial class GH_PersistentParam<T>
    {
        protected virtual T InstantiateT() => (T)Activator.CreateInstance(typeof(T));
        /// <summary>Picking values in the viewport; there is no viewport here.</summary>
        protected virtual GH_GetterResult Prompt_Singular(ref T value) => GH_GetterResult.cancel;
        protected virtual GH_GetterResult Prompt_Plural(ref List<T> values) => GH_GetterResult.cancel;
        protected virtual ToolStripMenuItem Menu_CustomMultiValueItem() => null;
    }

    public abstract partial class GH_Component
    {
        public abstract partial class GH_ParamManager
        {
            public int AddAngleParameter(string name, string nickname, string description, GH_ParamAccess access, double @default) =>
                Add(new Param_Number(), name, nickname, description, access, new object[] { @default });
            public int AddMeshParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Mesh(), name, nickname, description, access, new object[0]);
            public int AddCurveParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Curve(), name, nickname, description, access, new object[0]);
            public int AddRectangleParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Rectangle(), name, nickname, description, access, new object[0]);
            public int AddBoxParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Box(), name, nickname, description, access, new object[0]);
        }
    }
}

namespace Grasshopper.Kernel.Parameters
{
    public partial class Param_Number
    {
        /// <summary>Angles typed in degrees rather than radians.</summary>
        public bool UseDegrees { get; set; }
    }

    public partial class Param_Integer
    {
        public List<KeyValuePair<string, int>> NamedValues { get; } = new List<KeyValuePair<string, int>>();
        public void AddNamedValue(string name, int value) => NamedValues.Add(new KeyValuePair<string, int>(name, value));
    }

    public partial class Param_Mesh : GH_PersistentParam<GH_Mesh>
    {
        public Param_Mesh() : base("Mesh", "Mesh", "Contains a collection of polygon meshes", "Params", "Geometry") { }
        public override Guid ComponentGuid => new Guid("1e936df3-0eea-4246-8549-514cb8862b7a");
    }

    public partial class Param_Curve : GH_PersistentParam<GH_Curve>
    {
        public Param_Curve() : base("Curve", "Crv", "Contains a collection of generic curves", "Params", "Geometry") { }
        public override Guid ComponentGuid => new Guid("d5967b9f-e8ee-436b-a8ad-29fdcecf32d5");
    }

    public partial class Param_Rectangle : GH_PersistentParam<GH_Rectangle>
    {
        public Param_Rectangle() : base("Rectangle", "Rec", "Contains a collection of rectangles", "Params", "Geometry") { }
        public override Guid ComponentGuid => new Guid("83da014b-a550-4bf5-89ff-16e54225bd5d");
    }

    public partial class Param_Box : GH_PersistentParam<GH_Box>
    {
        public Param_Box() : base("Box", "Box", "Contains a collection of boxes", "Params", "Geometry") { }
        public override Guid ComponentGuid => new Guid("c9482db6-bea9-448d-98ff-fed6d69a8efc");
    }
}
