// Stand-in for the geometry library: Interval.
using System;
using System.Globalization;
namespace Rhino.Geometry
{
    [Serializable]
    public partial struct Interval : IEquatable<Interval>, IComparable<Interval>
    {
        public double T0, T1;
        public Interval(double t0, double t1) { T0 = t0; T1 = t1; }
        public Interval(Interval other) : this(other.T0, other.T1) { }
        public static Interval Unset => new Interval(RhinoMath.UnsetValue, RhinoMath.UnsetValue);
        public double this[int i] { get => i == 0 ? T0 : T1; set { if (i == 0) T0 = value; else T1 = value; } }
        public double Min => Math.Min(T0, T1);
        public double Max => Math.Max(T0, T1);
        public double Mid => 0.5 * (T0 + T1);
        public double Length => T1 - T0;
        public bool IsValid => RhinoMath.IsValidDouble(T0) && RhinoMath.IsValidDouble(T1);
        public bool IsIncreasing => IsValid && T0 < T1;
        public bool IsDecreasing => IsValid && T0 > T1;
        public bool IsSingleton => IsValid && T0 == T1;
        public double ParameterAt(double normalizedParameter) => (1.0 - normalizedParameter) * T0 + normalizedParameter * T1;
        public Interval ParameterIntervalAt(Interval n) => new Interval(ParameterAt(n.T0), ParameterAt(n.T1));
        public double NormalizedParameterAt(double t) => T1 != T0 ? (t - T0) / (T1 - T0) : (t == T0 ? 0.0 : RhinoMath.UnsetValue);
        public Interval NormalizedIntervalAt(Interval i) => new Interval(NormalizedParameterAt(i.T0), NormalizedParameterAt(i.T1));
        public bool IncludesParameter(double t) => IncludesParameter(t, false);
        public bool IncludesParameter(double t, bool strict) => strict ? (t > Min && t < Max) : (t >= Min && t <= Max);
        public bool IncludesInterval(Interval i) => IncludesInterval(i, false);
        public bool IncludesInterval(Interval i, bool strict) => IncludesParameter(i.T0, strict) && IncludesParameter(i.T1, strict);
        public void Reverse() { double t = T0; T0 = -T1; T1 = -t; }
        public void MakeIncreasing() { if (T0 > T1) { double t = T0; T0 = T1; T1 = t; } }
        public static Interval operator +(Interval a, double n) => new Interval(a.T0 + n, a.T1 + n);
        public static Interval operator +(double n, Interval a) => new Interval(a.T0 + n, a.T1 + n);
        public static Interval operator -(Interval a, double n) => new Interval(a.T0 - n, a.T1 - n);
        public static Interval operator -(double n, Interval a) => new Interval(n - a.T0, n - a.T1);
        public static Interval operator *(Interval a, double n) => new Interval(a.T0 * n, a.T1 * n);
        public static bool operator ==(Interval a, Interval b) => a.T0 == b.T0 && a.T1 == b.T1;
        public static bool operator !=(Interval a, Interval b) => !(a == b);
        public int CompareTo(Interval o) => T0 != o.T0 ? T0.CompareTo(o.T0) : T1.CompareTo(o.T1);
        public bool Equals(Interval o) => this == o;
        public bool EpsilonEquals(Interval o, double eps) => Math.Abs(T0 - o.T0) <= eps && Math.Abs(T1 - o.T1) <= eps;
        public override bool Equals(object obj) => obj is Interval i && this == i;
        public override int GetHashCode() => T0.GetHashCode() ^ (T1.GetHashCode() * 397);
        public override string ToString() => string.Format(CultureInfo.InvariantCulture, "{0} To {1}", T0, T1);
    }
}
