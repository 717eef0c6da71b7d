// Stand-in for the host SDK's path data: a data tree branch address as a value.
using Grasshopper.Kernel.Data;
using GH_IO.Serialization;

namespace Grasshopper.Kernel.Types
{
    public partial class GH_StructurePath : GH_Goo<GH_Path>
    {
        public GH_StructurePath() { }
        public GH_StructurePath(GH_Path path) : base(path) { }
        public override bool IsValid => m_value != null && m_value.Length > 0;
        public override string TypeName => "Path";
        public override string TypeDescription => "A data tree branch path";
        public override IGH_Goo Duplicate() => new GH_StructurePath(m_value == null ? null : new GH_Path(m_value));
        public override string ToString() => m_value?.ToString() ?? "<null>";

        /// <summary>From a path, an integer (one-element path) or text "{0;1}".</summary>
        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo && !(source is GH_StructurePath)) source = goo.ScriptVariable();
            switch (source)
            {
                case GH_StructurePath g: m_value = g.Value; return true;
                case GH_Path p: m_value = p; return true;
                case int i: m_value = new GH_Path(i); return true;
                case string s when GH_Path.TryParse(s, out var path): m_value = path; return true;
            }
            return false;
        }
        public override bool Write(GH_IWriter writer) { writer.SetString("path", ToString()); return true; }
        public override bool Read(GH_IReader reader) { GH_Path.TryParse(reader.GetString("path"), out var p); m_value = p; return p != null; }
    }
}
