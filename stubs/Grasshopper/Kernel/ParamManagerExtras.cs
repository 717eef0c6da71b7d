// Stand-in for the host SDK's parameter managers: the registration methods beyond the core ones.
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Grasshopper.Kernel.Parameters;
using Rhino.Geometry;

namespace Grasshopper.Kernel
{
    public abstract partial class GH_Component
    {
        public abstract partial class GH_ParamManager : IEnumerable<IGH_Param>
        {
            public IEnumerator<IGH_Param> GetEnumerator() => List.GetEnumerator();
            IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();

            public int AddNumberParameter(string name, string nickname, string description, GH_ParamAccess access, IEnumerable<double> defaultValue) =>
                Add(new Param_Number(), name, nickname, description, access, defaultValue.Cast<object>().ToArray());
            public int AddAngleParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Number { AngleParameter = true }, name, nickname, description, access, new object[0]);
            public int AddAngleParameter(string name, string nickname, string description, GH_ParamAccess access, double defaultValue) =>
                Add(new Param_Number { AngleParameter = true }, name, nickname, description, access, new object[] { defaultValue });
            public int AddCircleParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Circle(), name, nickname, description, access, new object[0]);
            public int AddArcParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Arc(), name, nickname, description, access, new object[0]);
            public int AddBoxParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Box(), name, nickname, description, access, new object[0]);
            public int AddBoxParameter(string name, string nickname, string description, GH_ParamAccess access, Box defaultValue) =>
                Add(new Param_Box(), name, nickname, description, access, new object[] { defaultValue });
            public int AddRectangleParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Rectangle(), name, nickname, description, access, new object[0]);
            public int AddRectangleParameter(string name, string nickname, string description, GH_ParamAccess access, Rectangle3d defaultValue) =>
                Add(new Param_Rectangle(), name, nickname, description, access, new object[] { defaultValue });
            public int AddLineParameter(string name, string nickname, string description, GH_ParamAccess access, Line defaultValue) =>
                Add(new Param_Line(), name, nickname, description, access, new object[] { defaultValue });
            public int AddPathParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_StructurePath(), name, nickname, description, access, new object[0]);
            public int AddCultureParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Culture(), name, nickname, description, access, new object[0]);
            public int AddCultureParameter(string name, string nickname, string description, GH_ParamAccess access, CultureInfo defaultValue) =>
                Add(new Param_Culture(), name, nickname, description, access, new object[] { defaultValue });
            public int AddCurveParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Curve(), name, nickname, description, access, new object[0]);
            public int AddGeometryParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Geometry(), name, nickname, description, access, new object[0]);
            public int AddSurfaceParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Surface(), name, nickname, description, access, new object[0]);
            public int AddBrepParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Brep(), name, nickname, description, access, new object[0]);
            public int AddMeshParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Mesh(), name, nickname, description, access, new object[0]);
        }
    }
}
