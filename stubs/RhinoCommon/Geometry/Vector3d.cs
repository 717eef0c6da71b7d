// Stand-in for the geometry library: Vector3d.
using System;
using System.Globalization;
namespace Rhino.Geometry
{
    [Serializable]
    public partial struct Vector3d : IEquatable<Vector3d>, IComparable<Vector3d>
    {
        public double X, Y, Z;
        public Vector3d(double x, double y, double z) { X = x; Y = y; Z = z; }
        public Vector3d(Vector3d v) : this(v.X, v.Y, v.Z) { }
        public Vector3d(Point3d p) : this(p.X, p.Y, p.Z) { }
        public Vector3d(Vector3f v) : this(v.X, v.Y, v.Z) { }
        public static Vector3d Zero => new Vector3d(0, 0, 0);
        public static Vector3d XAxis => new Vector3d(1, 0, 0);
        public static Vector3d YAxis => new Vector3d(0, 1, 0);
        public static Vector3d ZAxis => new Vector3d(0, 0, 1);
        public static Vector3d Unset => new Vector3d(RhinoMath.UnsetValue, RhinoMath.UnsetValue, RhinoMath.UnsetValue);
        public bool IsValid => RhinoMath.IsValidDouble(X) && RhinoMath.IsValidDouble(Y) && RhinoMath.IsValidDouble(Z);
        public double Length => Math.Sqrt(X * X + Y * Y + Z * Z);
        public double SquareLength => X * X + Y * Y + Z * Z;
        public bool IsZero => X == 0 && Y == 0 && Z == 0;
        public bool IsUnitVector => Math.Abs(Length - 1.0) <= RhinoMath.SqrtEpsilon;
        public double MaximumCoordinate => Math.Max(Math.Abs(X), Math.Max(Math.Abs(Y), Math.Abs(Z)));
        public double this[int i]
        {
            get => i == 0 ? X : i == 1 ? Y : i == 2 ? Z : throw new IndexOutOfRangeException();
            set { if (i == 0) X = value; else if (i == 1) Y = value; else if (i == 2) Z = value; else throw new IndexOutOfRangeException(); }
        }
        public bool Unitize()
        {
            double l = Length; if (l <= 0 || !IsValid) return false;
            X /= l; Y /= l; Z /= l; return true;
        }
        public bool IsTiny(double tolerance) => Math.Abs(X) <= tolerance && Math.Abs(Y) <= tolerance && Math.Abs(Z) <= tolerance;
        public bool IsTiny() => IsTiny(RhinoMath.ZeroTolerance);
        public void Reverse() { X = -X; Y = -Y; Z = -Z; }
        public void Transform(Transform xf)
        {
            double x = xf.M00 * X + xf.M01 * Y + xf.M02 * Z, y = xf.M10 * X + xf.M11 * Y + xf.M12 * Z, z = xf.M20 * X + xf.M21 * Y + xf.M22 * Z;
            X = x; Y = y; Z = z;
        }
        public bool Rotate(double angle, Vector3d axis) { Transform(Geometry.Transform.Rotation(angle, axis, Point3d.Origin)); return true; }
        public bool PerpendicularTo(Vector3d v)
        {
            // a vector perpendicular to v, from the smallest coordinate swap
            double ax = Math.Abs(v.X), ay = Math.Abs(v.Y), az = Math.Abs(v.Z);
            Vector3d r = ax <= ay && ax <= az ? new Vector3d(0, -v.Z, v.Y) : ay <= az ? new Vector3d(-v.Z, 0, v.X) : new Vector3d(-v.Y, v.X, 0);
            if (r.IsZero) return false; this = r; return true;
        }
        public int IsParallelTo(Vector3d other) => IsParallelTo(other, RhinoMath.DefaultAngleTolerance);
        public int IsParallelTo(Vector3d other, double angleTolerance)
        {
            double l = Length * other.Length; if (l <= 0) return 0;
            double c = (this * other) / l, ct = Math.Cos(angleTolerance);
            return c >= ct ? 1 : c <= -ct ? -1 : 0;
        }
        public bool IsPerpendicularTo(Vector3d other) => IsPerpendicularTo(other, RhinoMath.DefaultAngleTolerance);
        public bool IsPerpendicularTo(Vector3d other, double angleTolerance)
        {
            double l = Length * other.Length; if (l <= 0) return false;
            return Math.Abs((this * other) / l) <= Math.Sin(angleTolerance);
        }
        public bool EpsilonEquals(Vector3d o, double eps) => Math.Abs(X - o.X) <= eps && Math.Abs(Y - o.Y) <= eps && Math.Abs(Z - o.Z) <= eps;
        public static Vector3d CrossProduct(Vector3d a, Vector3d b) => new Vector3d(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X);
        public static double VectorAngle(Vector3d a, Vector3d b)
        {
            if (!a.Unitize() || !b.Unitize()) return RhinoMath.UnsetValue;
            double d = a * b; if (d > 1) d = 1; if (d < -1) d = -1;
            return Math.Acos(d);
        }
        public static double VectorAngle(Vector3d a, Vector3d b, Plane plane)
        {
            // angle from a to b measured counter-clockwise in the plane, in [0, 2pi)
            Point3d pa = plane.Origin + a, pb = plane.Origin + b;
            plane.ClosestParameter(pa, out double ax, out double ay); plane.ClosestParameter(pb, out double bx, out double by);
            double t = Math.Atan2(by, bx) - Math.Atan2(ay, ax);
            if (double.IsNaN(t)) return RhinoMath.UnsetValue;
            if (t < 0) t += 2 * Math.PI;
            return t;
        }
        public static double VectorAngle(Vector3d a, Vector3d b, Vector3d vNormal)
        {
            double ang = VectorAngle(a, b); if (ang == RhinoMath.UnsetValue) return ang;
            return CrossProduct(a, b) * vNormal < 0 ? 2 * Math.PI - ang : ang;
        }
        public static Vector3d operator +(Vector3d a, Vector3d b) => new Vector3d(a.X + b.X, a.Y + b.Y, a.Z + b.Z);
        public static Vector3d operator -(Vector3d a, Vector3d b) => new Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z);
        public static Vector3d operator -(Vector3d a) => new Vector3d(-a.X, -a.Y, -a.Z);
        public static double operator *(Vector3d a, Vector3d b) => a.X * b.X + a.Y * b.Y + a.Z * b.Z;
        public static Vector3d operator *(Vector3d a, double t) => new Vector3d(a.X * t, a.Y * t, a.Z * t);
        public static Vector3d operator *(double t, Vector3d a) => new Vector3d(a.X * t, a.Y * t, a.Z * t);
        public static Vector3d operator *(Transform m, Vector3d v) { v.Transform(m); return v; }
        public static Vector3d operator /(Vector3d a, double t) => new Vector3d(a.X / t, a.Y / t, a.Z / t);
        public static bool operator ==(Vector3d a, Vector3d b) => a.X == b.X && a.Y == b.Y && a.Z == b.Z;
        public static bool operator !=(Vector3d a, Vector3d b) => !(a == b);
        public static bool operator <(Vector3d a, Vector3d b) => a.CompareTo(b) < 0;
        public static bool operator >(Vector3d a, Vector3d b) => a.CompareTo(b) > 0;
        public static implicit operator Vector3d(Vector3f v) => new Vector3d(v.X, v.Y, v.Z);
        public int CompareTo(Vector3d o) => X != o.X ? X.CompareTo(o.X) : Y != o.Y ? Y.CompareTo(o.Y) : Z.CompareTo(o.Z);
        public bool Equals(Vector3d o) => this == o;
        public override bool Equals(object obj) => obj is Vector3d v && this == v;
        public override int GetHashCode() => X.GetHashCode() ^ (Y.GetHashCode() * 397) ^ (Z.GetHashCode() * 7919);
        public override string ToString() => string.Format(CultureInfo.InvariantCulture, "{{{0}, {1}, {2}}}", X, Y, Z);
        public string ToString(string format, IFormatProvider provider) => "{" + X.ToString(format, provider) + ", " + Y.ToString(format, provider) + ", " + Z.ToString(format, provider) + "}";
    }
}
