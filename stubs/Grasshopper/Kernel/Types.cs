// Stand-in for the host SDK's data types (goo): wrappers of values with their casts, including
// the casts from text that a text panel's output goes through.
using System;
using System.Drawing;
using System.Globalization;
using System.Linq;
using GH_IO.Serialization;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Types
{
    public partial interface IGH_Goo
    {
        bool IsValid { get; }
        string IsValidWhyNot { get; }
        string TypeName { get; }
        string TypeDescription { get; }
        IGH_Goo Duplicate();
        bool CastFrom(object source);
        bool CastTo<T>(out T target);
        object ScriptVariable();
        bool Write(GH_IWriter writer);
        bool Read(GH_IReader reader);
    }

    public abstract partial class GH_Goo<T> : IGH_Goo
    {
        protected T m_value;

        protected GH_Goo() { }
        protected GH_Goo(T internal_data) { m_value = internal_data; }
        protected GH_Goo(GH_Goo<T> other) { m_value = other.m_value; }

        public virtual T Value { get => m_value; set => m_value = value; }
        public abstract bool IsValid { get; }
        public virtual string IsValidWhyNot => IsValid ? string.Empty : "Invalid " + TypeName;
        public abstract string TypeName { get; }
        public abstract string TypeDescription { get; }
        public abstract IGH_Goo Duplicate();
        public abstract override string ToString();

        public virtual bool CastFrom(object source)
        {
            if (source is GH_Goo<T> goo) source = goo.Value;
            if (source is T t) { m_value = t; return true; }
            return false;
        }

        public virtual bool CastTo<Q>(ref Q target)
        {
            if (m_value is Q q) { target = q; return true; }
            if (typeof(Q).IsAssignableFrom(GetType())) { target = (Q)(object)this; return true; }
            return false;
        }

        bool IGH_Goo.CastTo<Q>(out Q target)
        {
            target = default(Q);
            return CastTo(ref target);
        }

        public virtual object ScriptVariable() => m_value;
        public virtual bool Write(GH_IWriter writer) => true;
        public virtual bool Read(GH_IReader reader) => true;
    }

    /// <summary>Formatting and parsing of numbers as the stand-in's text shows them.</summary>
    public static partial class GH_Format
    {
        public static string FormatDouble(double d) => d.ToString("G10", CultureInfo.InvariantCulture);
        internal static bool ParseDouble(string s, out double d) =>
            double.TryParse(s.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out d);

        /// <summary>Reads "{x, y, z}", "x,y,z" or "x y z" (two numbers give z = 0), and runs of them like "{x, y, z},{x, y, z}".</summary>
        internal static double[] ParseNumbers(string s)
        {
            var parts = s.Trim().Split(new[] { ',', ';', ' ', '{', '}', '(', ')' }, StringSplitOptions.RemoveEmptyEntries);
            var values = new double[parts.Length];
            for (int i = 0; i < parts.Length; i++)
                if (!ParseDouble(parts[i], out values[i])) return null;
            return values;
        }
    }

    public partial class GH_String : GH_Goo<string>
    {
        public GH_String() { m_value = string.Empty; }
        public GH_String(string s) : base(s) { }
        public override bool IsValid => m_value != null;
        public override string TypeName => "Text";
        public override string TypeDescription => "A text string";
        public override IGH_Goo Duplicate() => new GH_String(m_value);
        public override string ToString() => m_value;
        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo && !(source is GH_String)) source = goo.ScriptVariable();
            if (source is GH_String s) { m_value = s.Value; return true; }
            if (source == null) return false;
            m_value = source is double d ? GH_Format.FormatDouble(d) : source.ToString();
            return true;
        }
        public override bool CastTo<Q>(ref Q target)
        {
            if (typeof(Q).IsAssignableFrom(typeof(string))) { target = (Q)(object)m_value; return true; }
            var number = new GH_Number();
            if (number.CastFrom(this) && number.CastTo(ref target)) return true;
            return base.CastTo(ref target);
        }
        public override bool Write(GH_IWriter writer) { writer.SetString("text", m_value); return true; }
        public override bool Read(GH_IReader reader) { m_value = reader.GetString("text"); return true; }
    }

    public partial class GH_Number : GH_Goo<double>
    {
        public GH_Number() { }
        public GH_Number(double d) : base(d) { }
        public override bool IsValid => !double.IsNaN(m_value);
        public override string TypeName => "Number";
        public override string TypeDescription => "A double precision floating point number";
        public override IGH_Goo Duplicate() => new GH_Number(m_value);
        public override string ToString() => GH_Format.FormatDouble(m_value);
        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo) source = goo.ScriptVariable();
            switch (source)
            {
                case double d: m_value = d; return true;
                case float f: m_value = f; return true;
                case int i: m_value = i; return true;
                case long l: m_value = l; return true;
                case byte y: m_value = y; return true;
                case bool b: m_value = b ? 1 : 0; return true;
                case string s:
                    if (GH_Format.ParseDouble(s, out var v)) { m_value = v; return true; }
                    if (bool.TryParse(s.Trim(), out var t)) { m_value = t ? 1 : 0; return true; }
                    return false;
            }
            return false;
        }
        public override bool CastTo<Q>(ref Q target)
        {
            if (typeof(Q) == typeof(int)) { target = (Q)(object)(int)Math.Round(m_value); return true; }
            if (typeof(Q) == typeof(bool)) { target = (Q)(object)(m_value != 0); return true; }
            if (typeof(Q) == typeof(string)) { target = (Q)(object)ToString(); return true; }
            if (typeof(Q) == typeof(GH_Integer)) { target = (Q)(object)new GH_Integer((int)Math.Round(m_value)); return true; }
            if (typeof(Q) == typeof(GH_Boolean)) { target = (Q)(object)new GH_Boolean(m_value != 0); return true; }
            return base.CastTo(ref target);
        }
        public override bool Write(GH_IWriter writer) { writer.SetDouble("number", m_value); return true; }
        public override bool Read(GH_IReader reader) { m_value = reader.GetDouble("number"); return true; }
    }

    public partial class GH_Integer : GH_Goo<int>
    {
        public GH_Integer() { }
        public GH_Integer(int i) : base(i) { }
        public override bool IsValid => true;
        public override string TypeName => "Integer";
        public override string TypeDescription => "A 32-bit signed integer";
        public override IGH_Goo Duplicate() => new GH_Integer(m_value);
        public override string ToString() => m_value.ToString(CultureInfo.InvariantCulture);
        public override bool CastFrom(object source)
        {
            var n = new GH_Number();
            if (!n.CastFrom(source) || Math.Abs(n.Value) > int.MaxValue) return false;
            m_value = (int)Math.Round(n.Value);
            return true;
        }
        public override bool CastTo<Q>(ref Q target)
        {
            if (typeof(Q) == typeof(double)) { target = (Q)(object)(double)m_value; return true; }
            return new GH_Number(m_value).CastTo(ref target) || base.CastTo(ref target);
        }
        public override bool Write(GH_IWriter writer) { writer.SetInt32("number", m_value); return true; }
        public override bool Read(GH_IReader reader) { m_value = reader.GetInt32("number"); return true; }
    }

    public partial class GH_Boolean : GH_Goo<bool>
    {
        public GH_Boolean() { }
        public GH_Boolean(bool b) : base(b) { }
        public override bool IsValid => true;
        public override string TypeName => "Boolean";
        public override string TypeDescription => "A boolean value (True or False)";
        public override IGH_Goo Duplicate() => new GH_Boolean(m_value);
        public override string ToString() => m_value ? "True" : "False";
        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo) source = goo.ScriptVariable();
            if (source is string s && bool.TryParse(s.Trim(), out var b)) { m_value = b; return true; }
            var n = new GH_Number();
            if (!n.CastFrom(source)) return false;
            m_value = n.Value != 0;
            return true;
        }
        public override bool CastTo<Q>(ref Q target) => new GH_Number(m_value ? 1 : 0).CastTo(ref target) || base.CastTo(ref target);
        public override bool Write(GH_IWriter writer) { writer.SetBoolean("bool", m_value); return true; }
        public override bool Read(GH_IReader reader) { m_value = reader.GetBoolean("bool"); return true; }
    }

    /// <summary>Wraps any object that has no goo type of its own.</summary>
    public partial class GH_ObjectWrapper : GH_Goo<object>
    {
        public GH_ObjectWrapper() { }
        public GH_ObjectWrapper(object o) : base(o) { }
        public override bool IsValid => m_value != null;
        public override string TypeName => m_value?.GetType().Name ?? "null";
        public override string TypeDescription => "A wrapped object";
        public override IGH_Goo Duplicate() => new GH_ObjectWrapper(m_value);
        public override string ToString() => m_value?.ToString() ?? "<null>";
        public override bool CastFrom(object source)
        {
            m_value = source is GH_ObjectWrapper w ? w.Value : source;
            return true;
        }
        public override bool CastTo<Q>(ref Q target)
        {
            if (m_value is Q q) { target = q; return true; }
            if (m_value is IGH_Goo g) return g.CastTo(out target);
            return base.CastTo(ref target);
        }
    }

    public partial class GH_Colour : GH_Goo<Color>
    {
        public GH_Colour() { }
        public GH_Colour(Color c) : base(c) { }
        public override bool IsValid => true;
        public override string TypeName => "Colour";
        public override string TypeDescription => "An ARGB colour";
        public override IGH_Goo Duplicate() => new GH_Colour(m_value);
        public override string ToString() => $"{m_value.A},{m_value.R},{m_value.G},{m_value.B}";
        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo) source = goo.ScriptVariable();
            switch (source)
            {
                case Color c: m_value = c; return true;
                case int argb: m_value = Color.FromArgb(argb); return true;
                case string s:
                    var n = GH_Format.ParseNumbers(s);
                    if (n != null && (n.Length == 3 || n.Length == 4))
                    {
                        var v = n.Select(x => (int)Math.Max(0, Math.Min(255, x))).ToArray();
                        m_value = v.Length == 3 ? Color.FromArgb(v[0], v[1], v[2]) : Color.FromArgb(v[0], v[1], v[2], v[3]);
                        return true;
                    }
                    var named = Color.FromName(s.Trim());
                    if (!named.IsKnownColor) return false;
                    m_value = named;
                    return true;
            }
            return false;
        }
        public override bool Write(GH_IWriter writer) { writer.SetDrawingColor("color", m_value); return true; }
        public override bool Read(GH_IReader reader) { m_value = reader.GetDrawingColor("color"); return true; }
    }

    public partial class GH_Interval : GH_Goo<Interval>
    {
        public GH_Interval() { }
        public GH_Interval(Interval i) : base(i) { }
        public override bool IsValid => m_value.IsValid;
        public override string TypeName => "Domain";
        public override string TypeDescription => "A numeric domain";
        public override IGH_Goo Duplicate() => new GH_Interval(m_value);
        public override string ToString() => GH_Format.FormatDouble(m_value.T0) + " To " + GH_Format.FormatDouble(m_value.T1);
        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo && !(source is GH_Interval)) source = goo.ScriptVariable();
            switch (source)
            {
                case GH_Interval g: m_value = g.Value; return true;
                case Interval i: m_value = i; return true;
                case double d: m_value = new Interval(0, d); return true;
                case int n: m_value = new Interval(0, n); return true;
                case string s:
                    var parts = s.Split(new[] { " To ", " to ", "," }, StringSplitOptions.RemoveEmptyEntries);
                    if (parts.Length == 2 && GH_Format.ParseDouble(parts[0], out var a) && GH_Format.ParseDouble(parts[1], out var b))
                    { m_value = new Interval(a, b); return true; }
                    if (parts.Length == 1 && GH_Format.ParseDouble(parts[0], out b)) { m_value = new Interval(0, b); return true; }
                    return false;
            }
            return false;
        }
        public override bool Write(GH_IWriter writer) { writer.SetDouble("t0", m_value.T0); writer.SetDouble("t1", m_value.T1); return true; }
        public override bool Read(GH_IReader reader) { m_value = new Interval(reader.GetDouble("t0"), reader.GetDouble("t1")); return true; }
    }
}
