// Stand-in for the host SDK's two-dimensional domain: a pair of intervals {u} and {v}.
using System;
using GH_IO.Serialization;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Types
{
    public partial struct UVInterval
    {
        public UVInterval(Interval u, Interval v) { U = u; V = v; }
        public Interval U { get; set; }
        public Interval V { get; set; }
        public double U0 => U.T0;
        public double U1 => U.T1;
        public double V0 => V.T0;
        public double V1 => V.T1;
        public bool IsValid => U.IsValid && V.IsValid;
        public override string ToString() => new GH_Interval(U) + ", " + new GH_Interval(V);
    }

    public partial class GH_Interval2D : GH_Goo<UVInterval>
    {
        public GH_Interval2D() { }
        public GH_Interval2D(UVInterval i) : base(i) { }
        public override bool IsValid => m_value.IsValid;
        public override string TypeName => "Domain²";
        public override string TypeDescription => "A two-dimensional numeric domain";
        public override IGH_Goo Duplicate() => new GH_Interval2D(m_value);
        public override string ToString() => m_value.ToString();

        /// <summary>From a pair of domains, one domain (used for both), or text "u0 To u1, v0 To v1".</summary>
        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo && !(source is GH_Interval2D)) source = goo.ScriptVariable();
            switch (source)
            {
                case GH_Interval2D g: m_value = g.Value; return true;
                case UVInterval uv: m_value = uv; return true;
                case Interval i: m_value = new UVInterval(i, i); return true;
                case string s:
                    var parts = s.Split(',');
                    GH_Interval u = new GH_Interval(), v = new GH_Interval();
                    if (parts.Length == 2 && u.CastFrom(parts[0]) && v.CastFrom(parts[1])) { m_value = new UVInterval(u.Value, v.Value); return true; }
                    if (parts.Length == 1 && u.CastFrom(s)) { m_value = new UVInterval(u.Value, u.Value); return true; }
                    return false;
            }
            return false;
        }
        public override bool Write(GH_IWriter writer)
        {
            writer.SetDouble("u0", m_value.U0); writer.SetDouble("u1", m_value.U1);
            writer.SetDouble("v0", m_value.V0); writer.SetDouble("v1", m_value.V1);
            return true;
        }
        public override bool Read(GH_IReader reader)
        {
            m_value = new UVInterval(new Interval(reader.GetDouble("u0"), reader.GetDouble("u1")), new Interval(reader.GetDouble("v0"), reader.GetDouble("v1")));
            return true;
        }
    }
}
