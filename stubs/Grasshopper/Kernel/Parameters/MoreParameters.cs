// Stand-in for the host SDK's parameters of value shapes, paths and cultures, the angle setting
// of number parameters and the named values of integer parameters.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using GH_IO.Serialization;
using Grasshopper.Kernel.Types;

namespace Grasshopper.Kernel.Parameters
{
    public partial class Param_Circle : GH_PersistentParam<GH_Circle>
    {
        public Param_Circle() : base("Circle", "Circle", "Contains a collection of circles", "Params", "Geometry") { }
        public override Guid ComponentGuid => new Guid("d1028c72-ff86-4057-9eb0-36c687a4d98c");
    }

    public partial class Param_Arc : GH_PersistentParam<GH_Arc>
    {
        public Param_Arc() : base("Arc", "Arc", "Contains a collection of arcs", "Params", "Geometry") { }
        public override Guid ComponentGuid => new Guid("04d3eace-deb0-4e88-b6ab-1b1de2d5bd2a");
    }

    public partial class Param_Box : GH_PersistentParam<GH_Box>
    {
        public Param_Box() : base("Box", "Box", "Contains a collection of boxes", "Params", "Geometry") { }
        public override Guid ComponentGuid => new Guid("c9482db6-bea9-448d-98ff-fed6d69a8efc");
    }

    public partial class Param_Rectangle : GH_PersistentParam<GH_Rectangle>
    {
        public Param_Rectangle() : base("Rectangle", "Rec", "Contains a collection of rectangles", "Params", "Geometry") { }
        public override Guid ComponentGuid => new Guid("83da014b-a550-4bf5-89ff-16e54225bd5d");
    }

    public partial class Param_StructurePath : GH_PersistentParam<GH_StructurePath>
    {
        public Param_StructurePath() : base("Path", "Path", "Contains a collection of data tree paths", "Params", "Primitive") { }
        public override Guid ComponentGuid => new Guid("56c9c942-791f-4eeb-a4f0-82b93f1c0909");
    }

    public partial class Param_Culture : GH_PersistentParam<GH_Culture>
    {
        public Param_Culture() : base("Culture", "C", "Contains a collection of cultures", "Params", "Primitive") { }
        public override Guid ComponentGuid => new Guid("7fa15783-70da-485c-98c0-a099e6988c3b");
    }

    /// <summary>An integer parameter may name some of its values; the menu sets the value by name.</summary>
    public partial class Param_Integer
    {
        public class NamedValue
        {
            public string Name;
            public int Value;
            public NamedValue(string name, int value) { Name = name; Value = value; }
        }
        List<NamedValue> m_namedValues = new List<NamedValue>();

        public bool HasNamedValues => m_namedValues.Count > 0;
        public void AddNamedValue(string name, int value) => m_namedValues.Add(new NamedValue(name, value));
        public void ClearNamedValues() => m_namedValues.Clear();

        public override void AppendAdditionalMenuItems(ToolStripDropDown menu)
        {
            base.AppendAdditionalMenuItems(menu);
            if (!HasNamedValues || Kind == GH_ParamKind.output) return;
            var current = SourceCount == 0 && PersistentDataCount == 1 ? PersistentData.AllData(true).First().Value : (int?)null;
            foreach (var nv in m_namedValues)
                Menu_AppendItem(menu, nv.Name, (s, e) => { SetPersistentData(nv.Value); ExpireSolution(true); }, SourceCount == 0, current == nv.Value);
        }
    }
}
