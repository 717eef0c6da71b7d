// Stand-in for the host SDK: a date and time value, its parameter, and its registration.
using System;
using System.Globalization;
using GH_IO.Serialization;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;

namespace Grasshopper.Kernel.Types
{
    public partial class GH_Time : GH_Goo<DateTime>
    {
        public GH_Time() { }
        public GH_Time(DateTime t) : base(t) { }
        public override bool IsValid => true;
        public override string TypeName => "Time";
        public override string TypeDescription => "A date and time";
        public override IGH_Goo Duplicate() => new GH_Time(m_value);
        public override string ToString() => m_value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
        /// <summary>Text is read as an invariant-culture date and time.</summary>
        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo g && !(source is GH_Time)) source = g.ScriptVariable();
            if (source is string s) return DateTime.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.None, out m_value);
            return base.CastFrom(source);
        }
        public override bool Write(GH_IWriter writer) { writer.SetDate("time", m_value); return true; }
        public override bool Read(GH_IReader reader) { m_value = reader.GetDate("time"); return true; }
    }
}

namespace Grasshopper.Kernel.Parameters
{
    public partial class Param_Time : GH_PersistentParam<GH_Time>
    {
        public Param_Time() : base("Time", "Time", "Contains a collection of times", "Params", "Primitive") { }
        public override Guid ComponentGuid => new Guid("81dfff08-0c83-4f1b-a358-14791d642d9e");
    }
}

namespace Grasshopper.Kernel
{
    public abstract partial class GH_Component
    {
        public abstract partial class GH_ParamManager
        {
            public int AddTimeParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Time(), name, nickname, description, access, new object[0]);
        }
    }
}
