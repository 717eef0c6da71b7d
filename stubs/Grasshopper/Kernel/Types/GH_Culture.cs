// Stand-in for the host SDK's culture data: the formatting and comparison rules of a language.
using System;
using System.Globalization;
using GH_IO.Serialization;

namespace Grasshopper.Kernel.Types
{
    public partial class GH_Culture : GH_Goo<CultureInfo>
    {
        public GH_Culture() { m_value = CultureInfo.InvariantCulture; }
        public GH_Culture(CultureInfo c) : base(c) { }
        public override bool IsValid => m_value != null;
        public override string TypeName => "Culture";
        public override string TypeDescription => "Language and formatting rules";
        public override IGH_Goo Duplicate() => new GH_Culture(m_value);
        public override string ToString() => m_value == null ? "<null>" : m_value.Name.Length == 0 ? "Invariant" : m_value.Name;

        /// <summary>From a culture, a culture name ("en-US", "Invariant" or empty) or a locale id.</summary>
        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo && !(source is GH_Culture)) source = goo.ScriptVariable();
            try
            {
                switch (source)
                {
                    case GH_Culture g: m_value = g.Value; return true;
                    case CultureInfo c: m_value = c; return true;
                    case int lcid: m_value = CultureInfo.GetCultureInfo(lcid); return true;
                    case double d: m_value = CultureInfo.GetCultureInfo((int)d); return true;
                    case string s:
                        s = s.Trim();
                        if (int.TryParse(s, out var id)) { m_value = CultureInfo.GetCultureInfo(id); return true; }
                        m_value = s.Equals("Invariant", StringComparison.OrdinalIgnoreCase) ? CultureInfo.InvariantCulture : CultureInfo.GetCultureInfo(s);
                        return true;
                }
            }
            catch (CultureNotFoundException) { }
            return false;
        }
        public override bool Write(GH_IWriter writer) { writer.SetString("culture", m_value.Name); return true; }
        public override bool Read(GH_IReader reader) { m_value = CultureInfo.GetCultureInfo(reader.GetString("culture")); return true; }
    }
}
