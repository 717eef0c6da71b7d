// Stand-in for the geometry library: single precision, 2D and 4D points and vectors.
using System;
using System.Globalization;
namespace Rhino.Geometry
{
    [Serializable]
    public partial struct Point3f : IEquatable<Point3f>
    {
        public float X, Y, Z;
        public Point3f(float x, float y, float z) { X = x; Y = y; Z = z; }
        public static Point3f Origin => new Point3f(0, 0, 0);
        public static Point3f Unset => new Point3f(RhinoMath.UnsetSingle, RhinoMath.UnsetSingle, RhinoMath.UnsetSingle);
        public bool IsValid => RhinoMath.IsValidSingle(X) && RhinoMath.IsValidSingle(Y) && RhinoMath.IsValidSingle(Z);
        public double DistanceTo(Point3f o) => ((Point3d)this).DistanceTo(o);
        public void Transform(Transform xf) { Point3d p = this; p.Transform(xf); X = (float)p.X; Y = (float)p.Y; Z = (float)p.Z; }
        public static Point3f operator +(Point3f a, Vector3f v) => new Point3f(a.X + v.X, a.Y + v.Y, a.Z + v.Z);
        public static Vector3f operator -(Point3f a, Point3f b) => new Vector3f(a.X - b.X, a.Y - b.Y, a.Z - b.Z);
        public static bool operator ==(Point3f a, Point3f b) => a.X == b.X && a.Y == b.Y && a.Z == b.Z;
        public static bool operator !=(Point3f a, Point3f b) => !(a == b);
        public static explicit operator Point3f(Point3d p) => new Point3f((float)p.X, (float)p.Y, (float)p.Z);
        public bool Equals(Point3f o) => this == o;
        public override bool Equals(object obj) => obj is Point3f p && this == p;
        public override int GetHashCode() => X.GetHashCode() ^ (Y.GetHashCode() * 397) ^ (Z.GetHashCode() * 7919);
        public override string ToString() => string.Format(CultureInfo.InvariantCulture, "{{{0}, {1}, {2}}}", X, Y, Z);
    }

    [Serializable]
    public partial struct Vector3f : IEquatable<Vector3f>
    {
        public float X, Y, Z;
        public Vector3f(float x, float y, float z) { X = x; Y = y; Z = z; }
        public static Vector3f Zero => new Vector3f(0, 0, 0);
        public static Vector3f XAxis => new Vector3f(1, 0, 0);
        public static Vector3f YAxis => new Vector3f(0, 1, 0);
        public static Vector3f ZAxis => new Vector3f(0, 0, 1);
        public static Vector3f Unset => new Vector3f(RhinoMath.UnsetSingle, RhinoMath.UnsetSingle, RhinoMath.UnsetSingle);
        public bool IsValid => RhinoMath.IsValidSingle(X) && RhinoMath.IsValidSingle(Y) && RhinoMath.IsValidSingle(Z);
        public double Length => Math.Sqrt(X * X + Y * Y + Z * Z);
        public bool Unitize() { double l = Length; if (l <= 0) return false; X = (float)(X / l); Y = (float)(Y / l); Z = (float)(Z / l); return true; }
        public void Reverse() { X = -X; Y = -Y; Z = -Z; }
        public void Transform(Transform xf) { Vector3d v = this; v.Transform(xf); X = (float)v.X; Y = (float)v.Y; Z = (float)v.Z; }
        public static Vector3f CrossProduct(Vector3f a, Vector3f b) => new Vector3f(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X);
        public static Vector3f operator +(Vector3f a, Vector3f b) => new Vector3f(a.X + b.X, a.Y + b.Y, a.Z + b.Z);
        public static Vector3f operator -(Vector3f a, Vector3f b) => new Vector3f(a.X - b.X, a.Y - b.Y, a.Z - b.Z);
        public static Vector3f operator -(Vector3f a) => new Vector3f(-a.X, -a.Y, -a.Z);
        public static double operator *(Vector3f a, Vector3f b) => a.X * b.X + a.Y * b.Y + a.Z * b.Z;
        public static Vector3f operator *(Vector3f a, float t) => new Vector3f(a.X * t, a.Y * t, a.Z * t);
        public static Vector3f operator *(float t, Vector3f a) => new Vector3f(a.X * t, a.Y * t, a.Z * t);
        public static bool operator ==(Vector3f a, Vector3f b) => a.X == b.X && a.Y == b.Y && a.Z == b.Z;
        public static bool operator !=(Vector3f a, Vector3f b) => !(a == b);
        public static explicit operator Vector3f(Vector3d v) => new Vector3f((float)v.X, (float)v.Y, (float)v.Z);
        public bool Equals(Vector3f o) => this == o;
        public override bool Equals(object obj) => obj is Vector3f v && this == v;
        public override int GetHashCode() => X.GetHashCode() ^ (Y.GetHashCode() * 397) ^ (Z.GetHashCode() * 7919);
        public override string ToString() => string.Format(CultureInfo.InvariantCulture, "{{{0}, {1}, {2}}}", X, Y, Z);
    }

    [Serializable]
    public partial struct Point2d : IEquatable<Point2d>
    {
        public double X, Y;
        public Point2d(double x, double y) { X = x; Y = y; }
        public Point2d(Point3d p) { X = p.X; Y = p.Y; }
        public static Point2d Origin => new Point2d(0, 0);
        public static Point2d Unset => new Point2d(RhinoMath.UnsetValue, RhinoMath.UnsetValue);
        public bool IsValid => RhinoMath.IsValidDouble(X) && RhinoMath.IsValidDouble(Y);
        /// <summary>
        /// Any index other than 0 reads and writes Y in this stub; RhinoCommon's Point2d indexer
        /// throws IndexOutOfRangeException for anything but 0 or 1.
        /// </summary>
        public double this[int i] { get => i == 0 ? X : Y; set { if (i == 0) X = value; else Y = value; } }
        public double DistanceTo(Point2d o) { double dx = X - o.X, dy = Y - o.Y; return Math.Sqrt(dx * dx + dy * dy); }
        public static Point2d operator +(Point2d a, Point2d b) => new Point2d(a.X + b.X, a.Y + b.Y);
        public static Point2d operator *(Point2d a, double t) => new Point2d(a.X * t, a.Y * t);
        public static Point2d operator *(double t, Point2d a) => new Point2d(a.X * t, a.Y * t);
        public static Point2d operator /(Point2d a, double t) => new Point2d(a.X / t, a.Y / t);
        public static bool operator ==(Point2d a, Point2d b) => a.X == b.X && a.Y == b.Y;
        public static bool operator !=(Point2d a, Point2d b) => !(a == b);
        public bool Equals(Point2d o) => this == o;
        public override bool Equals(object obj) => obj is Point2d p && this == p;
        public override int GetHashCode() => X.GetHashCode() ^ (Y.GetHashCode() * 397);
        public override string ToString() => string.Format(CultureInfo.InvariantCulture, "{{{0}, {1}}}", X, Y);
    }

    [Serializable]
    public partial struct Point4d : IEquatable<Point4d>
    {
        public double X, Y, Z, W;
        public Point4d(double x, double y, double z, double w) { X = x; Y = y; Z = z; W = w; }
        public Point4d(Point3d p) : this(p.X, p.Y, p.Z, 1.0) { }
        public static Point4d Unset => new Point4d(RhinoMath.UnsetValue, RhinoMath.UnsetValue, RhinoMath.UnsetValue, RhinoMath.UnsetValue);
        public bool IsValid => RhinoMath.IsValidDouble(X) && RhinoMath.IsValidDouble(Y) && RhinoMath.IsValidDouble(Z) && RhinoMath.IsValidDouble(W);
        public static Point4d operator +(Point4d a, Point4d b) => new Point4d(a.X + b.X, a.Y + b.Y, a.Z + b.Z, a.W + b.W);
        public static Point4d operator -(Point4d a, Point4d b) => new Point4d(a.X - b.X, a.Y - b.Y, a.Z - b.Z, a.W - b.W);
        public static Point4d operator *(Point4d a, double t) => new Point4d(a.X * t, a.Y * t, a.Z * t, a.W * t);
        public static bool operator ==(Point4d a, Point4d b) => a.X == b.X && a.Y == b.Y && a.Z == b.Z && a.W == b.W;
        public static bool operator !=(Point4d a, Point4d b) => !(a == b);
        public bool Equals(Point4d o) => this == o;
        public override bool Equals(object obj) => obj is Point4d p && this == p;
        public override int GetHashCode() => X.GetHashCode() ^ (Y.GetHashCode() * 397) ^ (Z.GetHashCode() * 7919) ^ (W.GetHashCode() * 31);
        public override string ToString() => string.Format(CultureInfo.InvariantCulture, "{{{0}, {1}, {2}, {3}}}", X, Y, Z, W);
    }
}
