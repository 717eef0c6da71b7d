// Stand-in for the host SDK's expression parser: variant values, a recursive-descent evaluator of
// numbers, text, points and complex numbers with variables, operators and functions, and the
// rewriting of typed symbols into the evaluator's syntax.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using Grasshopper.Kernel.Expressions;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;

namespace Grasshopper.Kernel.Expressions
{
    public enum GH_VariantType { Unset, Bool, Int, Double, Complex, String, Point, Plane }

    /// <summary>One value of an expression: unset, boolean, integer, number, complex, text, point or plane.</summary>
    public partial class GH_Variant
    {
        object _v;
        public GH_Variant() { }
        public GH_Variant(bool v) { Set(GH_VariantType.Bool, v); }
        public GH_Variant(int v) { Set(GH_VariantType.Int, v); }
        public GH_Variant(double v) { Set(GH_VariantType.Double, v); }
        public GH_Variant(Complex v) { Set(GH_VariantType.Complex, v); }
        public GH_Variant(string v) { Set(v == null ? GH_VariantType.Unset : GH_VariantType.String, v); }
        public GH_Variant(Point3d v) { Set(GH_VariantType.Point, v); }
        public GH_Variant(Plane v) { Set(GH_VariantType.Plane, v); }
        void Set(GH_VariantType t, object v) { Type = t; _v = v; }

        public GH_VariantType Type { get; private set; }
        public bool IsNumeric => Type == GH_VariantType.Bool || Type == GH_VariantType.Int || Type == GH_VariantType.Double;
        public bool _Bool => Type == GH_VariantType.Bool ? (bool)_v : _Double != 0;
        public int _Int => Type == GH_VariantType.Int ? (int)_v : checked((int)Math.Round(_Double));
        public double _Double
        {
            get
            {
                switch (Type)
                {
                    case GH_VariantType.Bool: return (bool)_v ? 1 : 0;
                    case GH_VariantType.Int: return (int)_v;
                    case GH_VariantType.Double: return (double)_v;
                    case GH_VariantType.Complex when ((Complex)_v).Imaginary == 0: return ((Complex)_v).Real;
                    case GH_VariantType.String when double.TryParse((string)_v, NumberStyles.Float, CultureInfo.InvariantCulture, out var d): return d;
                }
                throw new InvalidCastException($"{Type} value cannot be read as a number");
            }
        }
        public Complex _Complex => Type == GH_VariantType.Complex ? (Complex)_v : new Complex(_Double, 0);
        public string _String => ToString();
        public Point3d _Point => Type == GH_VariantType.Point ? (Point3d)_v : Type == GH_VariantType.Plane ? _Plane.Origin
            : throw new InvalidCastException($"{Type} value cannot be read as a point");
        public Plane _Plane => Type == GH_VariantType.Plane ? (Plane)_v : throw new InvalidCastException($"{Type} value cannot be read as a plane");

        public GH_Variant Duplicate() => (GH_Variant)MemberwiseClone();

        public IGH_Goo ToGoo()
        {
            switch (Type)
            {
                case GH_VariantType.Bool: return new GH_Boolean((bool)_v);
                case GH_VariantType.Int: return new GH_Integer((int)_v);
                case GH_VariantType.Double: return new GH_Number((double)_v);
                case GH_VariantType.Complex: return new GH_ComplexNumber((Complex)_v);
                case GH_VariantType.String: return new GH_String((string)_v);
                case GH_VariantType.Point: return new GH_Point((Point3d)_v);
                case GH_VariantType.Plane: return new GH_Plane((Plane)_v);
            }
            return null;
        }

        public override string ToString()
        {
            switch (Type)
            {
                case GH_VariantType.Unset: return "Null";
                case GH_VariantType.Bool: return (bool)_v ? "True" : "False";
                case GH_VariantType.Complex:
                    var c = (Complex)_v;
                    return GH_Format.FormatDouble(c.Real) + (c.Imaginary < 0 ? "-" : "+") + GH_Format.FormatDouble(Math.Abs(c.Imaginary)) + "i";
                case GH_VariantType.Double: return GH_Format.FormatDouble((double)_v);
                case GH_VariantType.String: return (string)_v;
                default: return ToGoo().ToString();
            }
        }
    }

    /// <summary>Evaluates expressions: operators by precedence (or, xor, and, not, comparison, + -, * / %, unary -, ^),
    /// numbers, "text", {x, y, z} points, constants, variables and functions.</summary>
    public partial class GH_ExpressionParser
    {
        readonly Dictionary<string, GH_Variant> _variables = new Dictionary<string, GH_Variant>();
        Func<GH_Variant> _cached;
        Exception _cacheError;
        readonly bool _useConstants = true;

        public GH_ExpressionParser() { }
        /// <summary>useConstants: whether pi, e, phi and i are known.</summary>
        public GH_ExpressionParser(bool useConstants) { _useConstants = useConstants; }

        static readonly string[] Reserved = { "and", "or", "xor", "not", "mod", "true", "false" };
        public static bool IsValidVariableName(string name) =>
            !string.IsNullOrEmpty(name) && char.IsLetter(name[0]) && name.All(char.IsLetterOrDigit)
            && !Reserved.Contains(name.ToLowerInvariant()) && !Functions.ContainsKey(name);

        public void AddVariable(string name, double value) => AddVariableEx(name, new GH_Variant(value));
        public void AddVariableEx(string name, GH_Variant value) => _variables[name] = value ?? new GH_Variant();

        /// <summary>Parses once; errors surface when the cached expression is evaluated.</summary>
        public void CacheSymbols(string expression)
        {
            _cacheError = null; _cached = null;
            try { _cached = new Reader(this, expression).Parse(); }
            catch (Exception e) { _cacheError = e; }
        }

        public GH_Variant Evaluate()
        {
            if (_cacheError != null) throw new FormatException(_cacheError.Message, _cacheError);
            if (_cached == null) throw new InvalidOperationException("No expression has been cached");
            return _cached();
        }

        /// <summary>Evaluates an expression; null when it cannot be parsed or evaluated.</summary>
        public GH_Variant Evaluate(string expression)
        {
            try { return new Reader(this, expression).Parse()(); }
            catch (Exception) { return null; }
        }

        GH_Variant Lookup(string name)
        {
            if (_variables.TryGetValue(name, out var v)) return v;
            if (_useConstants)
                switch (name.ToLowerInvariant())
                {
                    case "pi": return new GH_Variant(Math.PI);
                    case "e": return new GH_Variant(Math.E);
                    case "phi": return new GH_Variant((1 + Math.Sqrt(5)) / 2);
                    case "i": return new GH_Variant(new Complex(0, 1));
                }
            switch (name.ToLowerInvariant())
            {
                case "true": return new GH_Variant(true);
                case "false": return new GH_Variant(false);
            }
            throw new InvalidOperationException($"Unknown variable '{name}'");
        }

        /// <summary>Tokenises and parses into a closure tree.</summary>
        sealed class Reader
        {
            readonly GH_ExpressionParser _owner;
            readonly List<string> _tokens = new List<string>();
            int _pos;

            public Reader(GH_ExpressionParser owner, string s)
            {
                _owner = owner;
                s = s ?? "";
                for (int i = 0; i < s.Length;)
                {
                    char c = s[i];
                    if (char.IsWhiteSpace(c)) { i++; continue; }
                    int start = i;
                    if (char.IsDigit(c) || c == '.' && i + 1 < s.Length && char.IsDigit(s[i + 1]))
                    {
                        while (i < s.Length && (char.IsDigit(s[i]) || s[i] == '.')) i++;
                        if (i < s.Length && (s[i] == 'e' || s[i] == 'E') && i + 1 < s.Length
                            && (char.IsDigit(s[i + 1]) || (s[i + 1] == '-' || s[i + 1] == '+') && i + 2 < s.Length && char.IsDigit(s[i + 2])))
                        { i += 2; while (i < s.Length && char.IsDigit(s[i])) i++; }
                    }
                    else if (char.IsLetter(c) || c == '_') while (i < s.Length && (char.IsLetterOrDigit(s[i]) || s[i] == '_')) i++;
                    else if (c == '"')
                    {
                        var sb = new StringBuilder("\"");
                        for (i++; ; i++)
                        {
                            if (i >= s.Length) throw new FormatException("Text is missing its closing quote");
                            if (s[i] == '"') { if (i + 1 < s.Length && s[i + 1] == '"') { sb.Append('"'); i++; } else { i++; break; } }
                            else sb.Append(s[i]);
                        }
                        _tokens.Add(sb.ToString()); continue;
                    }
                    else if (i + 1 < s.Length && new[] { "<=", ">=", "!=", "<>", "==", "&&", "||" }.Contains(s.Substring(i, 2))) i += 2;
                    else if ("+-*/%^()<>=!,{}".IndexOf(c) >= 0) i++;
                    else throw new FormatException($"Unexpected character '{c}' at position {i + 1}");
                    _tokens.Add(s.Substring(start, i - start));
                }
            }

            string Peek => _pos < _tokens.Count ? _tokens[_pos] : null;
            bool Accept(params string[] any)
            {
                if (Peek == null || !any.Any(a => string.Equals(a, Peek, StringComparison.OrdinalIgnoreCase))) return false;
                _pos++; return true;
            }
            void Expect(string t) { if (!Accept(t)) throw new FormatException($"Expected '{t}' but found {(Peek == null ? "the end" : "'" + Peek + "'")}"); }

            public Func<GH_Variant> Parse()
            {
                if (_tokens.Count == 0) throw new FormatException("The expression is empty");
                var f = Or();
                if (Peek != null) throw new FormatException($"Unexpected '{Peek}'");
                return f;
            }

            Func<GH_Variant> Or()
            {
                var a = Xor();
                while (Accept("or", "||")) { var l = a; var r = Xor(); a = () => Ops.Logic(l(), r(), (x, y) => x | y); }
                return a;
            }
            Func<GH_Variant> Xor()
            {
                var a = And();
                while (Accept("xor")) { var l = a; var r = And(); a = () => Ops.Logic(l(), r(), (x, y) => x ^ y); }
                return a;
            }
            Func<GH_Variant> And()
            {
                var a = Not();
                while (Accept("and", "&&")) { var l = a; var r = Not(); a = () => Ops.Logic(l(), r(), (x, y) => x & y); }
                return a;
            }
            Func<GH_Variant> Not()
            {
                if (Accept("not", "!")) { var a = Not(); return () => Ops.Logic(a(), new GH_Variant(true), (x, y) => !x); }
                return Compare();
            }
            Func<GH_Variant> Compare()
            {
                var a = Sum();
                string op = Peek;
                if (!Accept("=", "==", "!=", "<>", "<", ">", "<=", ">=")) return a;
                var b = Sum();
                return () => { var x = a(); var y = b(); return Ops.AnyUnset(x, y) ? Ops.Unset : new GH_Variant(Ops.Compare(op, x, y)); };
            }
            Func<GH_Variant> Sum()
            {
                var a = Product();
                for (string op = Peek; Accept("+", "-"); op = Peek) { var l = a; var r = Product(); var o = op; a = () => Ops.Binary(o, l(), r()); }
                return a;
            }
            Func<GH_Variant> Product()
            {
                var a = Unary();
                for (string op = Peek; Accept("*", "/", "%", "mod"); op = Peek)
                { var l = a; var r = Unary(); var o = op.ToLowerInvariant() == "mod" ? "%" : op; a = () => Ops.Binary(o, l(), r()); }
                return a;
            }
            Func<GH_Variant> Unary()
            {
                if (Accept("-")) { var a = Unary(); return () => Ops.Binary("*", new GH_Variant(-1), a()); }
                if (Accept("+")) return Unary();
                return Power();
            }
            Func<GH_Variant> Power()
            {
                var a = Primary();
                if (!Accept("^")) return a;
                var b = Unary();
                return () => Ops.Binary("^", a(), b());
            }
            Func<GH_Variant> Primary()
            {
                string t = Peek ?? throw new FormatException("The expression ends too early");
                _pos++;
                if (t == "(") { var e = Or(); Expect(")"); return e; }
                if (t == "{")
                {
                    var xyz = Arguments("}");
                    if (xyz.Count < 2 || xyz.Count > 3) throw new FormatException("A point takes two or three coordinates");
                    return () => new GH_Variant(new Point3d(xyz[0]()._Double, xyz[1]()._Double, xyz.Count > 2 ? xyz[2]()._Double : 0));
                }
                if (t[0] == '"') { var text = new GH_Variant(t.Substring(1)); return () => text; }
                if (char.IsDigit(t[0]) || t[0] == '.')
                {
                    GH_Variant n = int.TryParse(t, NumberStyles.None, CultureInfo.InvariantCulture, out var i) ? new GH_Variant(i)
                        : double.TryParse(t, NumberStyles.Float, CultureInfo.InvariantCulture, out var d) ? new GH_Variant(d)
                        : throw new FormatException($"'{t}' is not a number");
                    return () => n;
                }
                if (char.IsLetter(t[0]) || t[0] == '_')
                {
                    if (!Accept("(")) { var owner = _owner; return () => owner.Lookup(t); }
                    if (!Functions.TryGetValue(t, out var fn)) throw new FormatException($"Unknown function '{t}'");
                    var args = Arguments(")");
                    return () => { var v = args.Select(a => a()).ToArray(); return Ops.AnyUnset(v) ? Ops.Unset : fn(v); };
                }
                throw new FormatException($"Unexpected '{t}'");
            }
            List<Func<GH_Variant>> Arguments(string close)
            {
                var list = new List<Func<GH_Variant>>();
                if (Accept(close)) return list;
                do list.Add(Or()); while (Accept(","));
                Expect(close);
                return list;
            }
        }

        static Func<GH_Variant[], GH_Variant> Real(Func<double, double> f) => a => new GH_Variant(f(One(a)._Double));
        static GH_Variant One(GH_Variant[] a) => a.Length == 1 ? a[0] : throw new ArgumentException($"Function takes one argument, not {a.Length}");
        static GH_Variant[] Two(GH_Variant[] a) => a.Length == 2 ? a : throw new ArgumentException($"Function takes two arguments, not {a.Length}");

        /// <summary>
        /// Only the functions in this table are known here, matched regardless of case, so a call
        /// to any other name fails while parsing; the host's expression parser offers more
        /// functions than these.
        /// </summary>
        static readonly Dictionary<string, Func<GH_Variant[], GH_Variant>> Functions = new Dictionary<string, Func<GH_Variant[], GH_Variant>>(StringComparer.OrdinalIgnoreCase)
        {
            ["sin"] = Real(Math.Sin), ["cos"] = Real(Math.Cos), ["tan"] = Real(Math.Tan),
            ["asin"] = Real(Math.Asin), ["acos"] = Real(Math.Acos), ["atan"] = Real(Math.Atan),
            ["sinh"] = Real(Math.Sinh), ["cosh"] = Real(Math.Cosh), ["tanh"] = Real(Math.Tanh),
            ["sec"] = Real(x => 1 / Math.Cos(x)), ["csc"] = Real(x => 1 / Math.Sin(x)), ["cot"] = Real(x => 1 / Math.Tan(x)),
            ["sqrt"] = Real(Math.Sqrt), ["exp"] = Real(Math.Exp), ["ln"] = Real(Math.Log), ["log10"] = Real(Math.Log10),
            ["log"] = a => new GH_Variant(a.Length == 2 ? Math.Log(a[0]._Double, a[1]._Double) : Math.Log10(One(a)._Double)),
            ["floor"] = Real(Math.Floor), ["ceiling"] = Real(Math.Ceiling), ["trunc"] = Real(Math.Truncate),
            ["round"] = a => new GH_Variant(a.Length == 2 ? Math.Round(a[0]._Double, a[1]._Int) : Math.Round(One(a)._Double)),
            ["sign"] = a => new GH_Variant(Math.Sign(One(a)._Double)),
            ["abs"] = a => One(a).Type == GH_VariantType.Int ? new GH_Variant(Math.Abs(a[0]._Int))
                : a[0].Type == GH_VariantType.Complex ? new GH_Variant(Ops.Modulus(a[0]._Complex)) : new GH_Variant(Math.Abs(a[0]._Double)),
            ["pow"] = a => Ops.Binary("^", Two(a)[0], a[1]),
            ["atan2"] = a => new GH_Variant(Math.Atan2(Two(a)[0]._Double, a[1]._Double)),
            ["min"] = a => a.Length == 0 ? throw new ArgumentException("min needs values") : a.Aggregate((x, y) => Ops.Compare("<=", x, y) ? x : y),
            ["max"] = a => a.Length == 0 ? throw new ArgumentException("max needs values") : a.Aggregate((x, y) => Ops.Compare(">=", x, y) ? x : y),
            ["if"] = a => a.Length == 3 ? (a[0]._Bool ? a[1] : a[2]) : throw new ArgumentException("if takes a condition and two values"),
            ["complex"] = a => new GH_Variant(new Complex(Two(a)[0]._Double, a[1]._Double)),
            ["real"] = a => new GH_Variant(One(a)._Complex.Real), ["imag"] = a => new GH_Variant(One(a)._Complex.Imaginary),
            ["point"] = a => new GH_Variant(new Point3d(a[0]._Double, a[1]._Double, a.Length > 2 ? a[2]._Double : 0)),
            ["format"] = a => a.Length == 0 ? throw new ArgumentException("format needs a pattern")
                : new GH_Variant(string.Format(CultureInfo.InvariantCulture, a[0]._String, a.Skip(1).Select(v => (object)v.ToString()).ToArray())),
        };
    }

    /// <summary>Arithmetic and comparison of variants: integers stay integers while they fit, complex and points where either side is one.</summary>
    static class Ops
    {
        internal static GH_Variant Logic(GH_Variant a, GH_Variant b, Func<bool, bool, bool> f) => AnyUnset(a, b) ? Unset : new GH_Variant(f(a._Bool, b._Bool));
        internal static double Modulus(Complex c) => Math.Sqrt(c.Real * c.Real + c.Imaginary * c.Imaginary);

        internal static readonly GH_Variant Unset = new GH_Variant();
        internal static bool AnyUnset(params GH_Variant[] v) => v.Any(x => x.Type == GH_VariantType.Unset);

        /// <summary>A value without a value (an unset variable) makes the result unset too.</summary>
        internal static GH_Variant Binary(string op, GH_Variant a, GH_Variant b)
        {
            if (AnyUnset(a, b)) return Unset;
            if (a.Type == GH_VariantType.String || b.Type == GH_VariantType.String)
            {
                if (op == "+") return new GH_Variant(a._String + b._String);
                throw new InvalidOperationException($"Operator '{op}' is not defined for text");
            }
            if (a.Type == GH_VariantType.Point || b.Type == GH_VariantType.Point) return PointOp(op, a, b);
            if (a.Type == GH_VariantType.Complex || b.Type == GH_VariantType.Complex) return new GH_Variant(ComplexOp(op, a._Complex, b._Complex));
            if (a.Type == GH_VariantType.Int && b.Type == GH_VariantType.Int && op != "/")
            {
                long x = a._Int, y = b._Int, r;
                if (op == "%") { if (y == 0) throw new DivideByZeroException("Modulus by zero"); r = x % y; }
                else if (op == "^") { double p = Math.Pow(x, y); r = y >= 0 && Math.Abs(p) <= int.MaxValue ? (long)p : long.MaxValue; if (r == long.MaxValue) return new GH_Variant(p); }
                else r = op == "+" ? x + y : op == "-" ? x - y : x * y;
                return r >= int.MinValue && r <= int.MaxValue ? new GH_Variant((int)r) : new GH_Variant((double)r);
            }
            double u = a._Double, v = b._Double;
            switch (op)
            {
                case "+": return new GH_Variant(u + v);
                case "-": return new GH_Variant(u - v);
                case "*": return new GH_Variant(u * v);
                case "/": return new GH_Variant(u / v);
                case "%": return new GH_Variant(u % v);
                default:
                    if (u < 0 && v != Math.Round(v)) return new GH_Variant(ComplexOp("^", new Complex(u, 0), new Complex(v, 0)));
                    return new GH_Variant(Math.Pow(u, v));
            }
        }

        static GH_Variant PointOp(string op, GH_Variant a, GH_Variant b)
        {
            bool pa = a.Type == GH_VariantType.Point, pb = b.Type == GH_VariantType.Point;
            if (pa && pb && (op == "+" || op == "-"))
            {
                Point3d p = a._Point, q = b._Point; double s = op == "+" ? 1 : -1;
                return new GH_Variant(new Point3d(p.X + s * q.X, p.Y + s * q.Y, p.Z + s * q.Z));
            }
            if (pa && !pb && (op == "*" || op == "/") || pb && !pa && op == "*")
            {
                Point3d p = pa ? a._Point : b._Point; double f = pa ? b._Double : a._Double;
                if (op == "/") f = 1 / f;
                return new GH_Variant(new Point3d(p.X * f, p.Y * f, p.Z * f));
            }
            throw new InvalidOperationException($"Operator '{op}' is not defined for {a.Type} and {b.Type}");
        }

        static Complex ComplexOp(string op, Complex a, Complex b)
        {
            switch (op)
            {
                case "+": return new Complex(a.Real + b.Real, a.Imaginary + b.Imaginary);
                case "-": return new Complex(a.Real - b.Real, a.Imaginary - b.Imaginary);
                case "*": return new Complex(a.Real * b.Real - a.Imaginary * b.Imaginary, a.Real * b.Imaginary + a.Imaginary * b.Real);
                case "/":
                    double d = b.Real * b.Real + b.Imaginary * b.Imaginary;
                    return new Complex((a.Real * b.Real + a.Imaginary * b.Imaginary) / d, (a.Imaginary * b.Real - a.Real * b.Imaginary) / d);
                case "^":
                    // a^b = exp(b ln a)
                    if (a.Real == 0 && a.Imaginary == 0) return new Complex(0, 0);
                    double lr = Math.Log(Modulus(a)), li = Math.Atan2(a.Imaginary, a.Real);
                    double er = b.Real * lr - b.Imaginary * li, ei = b.Real * li + b.Imaginary * lr, m = Math.Exp(er);
                    return new Complex(m * Math.Cos(ei), m * Math.Sin(ei));
            }
            throw new InvalidOperationException($"Operator '{op}' is not defined for complex numbers");
        }

        internal static bool Compare(string op, GH_Variant a, GH_Variant b)
        {
            int c;
            if (a.Type == GH_VariantType.String || b.Type == GH_VariantType.String) c = string.CompareOrdinal(a._String, b._String);
            else if (a.IsNumeric && b.IsNumeric) c = a._Double.CompareTo(b._Double);
            else if (op == "=" || op == "==" || op == "!=" || op == "<>")
                c = a.Type == GH_VariantType.Point || b.Type == GH_VariantType.Point ? (a._Point == b._Point ? 0 : 1)
                    : (a._Complex.Real == b._Complex.Real && a._Complex.Imaginary == b._Complex.Imaginary ? 0 : 1);
            else throw new InvalidOperationException($"{a.Type} and {b.Type} cannot be ordered");
            switch (op)
            {
                case "<": return c < 0;
                case ">": return c > 0;
                case "<=": return c <= 0;
                case ">=": return c >= 0;
                case "!=": case "<>": return c != 0;
                default: return c == 0;
            }
        }
    }

    /// <summary>Rewrites symbols a user may type (×, ÷, ², √, π, ≤ ...) into the evaluator's syntax.</summary>
    public static partial class GH_ExpressionSyntaxWriter
    {
        static readonly string[,] Symbols =
        {
            { "×", "*" }, { "·", "*" }, { "÷", "/" }, { "≠", "!=" }, { "≤", "<=" }, { "≥", ">=" }, { "²", "^2" }, { "³", "^3" },
            { "√", "sqrt" }, { "π", "pi" }, { "φ", "phi" }, { "∧", " and " }, { "∨", " or " }, { "¬", " not " },
        };

        /// <summary>Null for no text; otherwise the text with typed symbols rewritten.</summary>
        public static string RewriteForEvaluator(string expression)
        {
            if (expression == null) return null;
            for (int i = 0; i < Symbols.GetLength(0); i++) expression = expression.Replace(Symbols[i, 0], Symbols[i, 1]);
            return expression.Trim();
        }

        public static string RewriteAll(string expression) => RewriteForEvaluator(expression);
    }
}

namespace Grasshopper.Kernel
{
    public partial class GH_Document
    {
        public GH_ExpressionParser CreateExpressionParser() => new GH_ExpressionParser(true);
    }

    public static partial class GH_Convert
    {
        /// <summary>Evaluates text as an expression (rewriting typed symbols first if asked); null when it fails.</summary>
        public static GH_Variant ParseExpression(string expression, bool rewrite) =>
            new GH_ExpressionParser(true).Evaluate(rewrite ? GH_ExpressionSyntaxWriter.RewriteAll(expression) : expression);

        /// <summary>A variant holding the value; text that reads as a number or boolean becomes one; null for what no variant holds.</summary>
        public static GH_Variant ToVariant(object data)
        {
            if (data is GH_Variant v) return v;
            if (data is IGH_Goo goo) data = goo.ScriptVariable();
            switch (data)
            {
                case GH_Variant w: return w;
                case bool b: return new GH_Variant(b);
                case int i: return new GH_Variant(i);
                case long l: return l >= int.MinValue && l <= int.MaxValue ? new GH_Variant((int)l) : new GH_Variant((double)l);
                case double d: return new GH_Variant(d);
                case float f: return new GH_Variant(f);
                case Complex c: return new GH_Variant(c);
                case Point3d p: return new GH_Variant(p);
                case Vector3d vec: return new GH_Variant(new Point3d(vec));
                case Plane pl: return new GH_Variant(pl);
                case string s:
                    var t = s.Trim();
                    if (int.TryParse(t, NumberStyles.Integer, CultureInfo.InvariantCulture, out var n)) return new GH_Variant(n);
                    if (double.TryParse(t, NumberStyles.Float, CultureInfo.InvariantCulture, out var x)) return new GH_Variant(x);
                    if (bool.TryParse(t, out var y)) return new GH_Variant(y);
                    return new GH_Variant(s);
            }
            return null;
        }

        /// <summary>A nickname as a variable name: letters and digits kept, everything else dropped.</summary>
        public static string ToVariableName(string name) => new string((name ?? "").Where(char.IsLetterOrDigit).ToArray());
    }
}
