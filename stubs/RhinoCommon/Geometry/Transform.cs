// Stand-in for the geometry library: Transform (4x4 matrix, row-major, acting on column vectors).
using System;
using System.Globalization;
namespace Rhino.Geometry
{
    [Serializable]
    public partial struct Transform : IEquatable<Transform>
    {
        public double M00, M01, M02, M03, M10, M11, M12, M13, M20, M21, M22, M23, M30, M31, M32, M33;
        public Transform(double diagonalValue) : this() { M00 = M11 = M22 = diagonalValue; M33 = 1.0; }
        public double this[int row, int column]
        {
            get
            {
                // Only the flattened index row * 4 + column is checked here, so a pair such as (0,
                // 5) reads M11 and (1, -1) reads M03 instead of throwing; RhinoCommon checks row
                // and column separately against 0 to 3.
                switch (row * 4 + column)
                {
                    case 0: return M00; case 1: return M01; case 2: return M02; case 3: return M03;
                    case 4: return M10; case 5: return M11; case 6: return M12; case 7: return M13;
                    case 8: return M20; case 9: return M21; case 10: return M22; case 11: return M23;
                    case 12: return M30; case 13: return M31; case 14: return M32; case 15: return M33;
                }
                throw new IndexOutOfRangeException();
            }
            set
            {
                // As in the getter, an out-of-range row or column whose flattened index lands in 0
                // to 15 writes to another entry here rather than throwing as RhinoCommon does.
                switch (row * 4 + column)
                {
                    case 0: M00 = value; break; case 1: M01 = value; break; case 2: M02 = value; break; case 3: M03 = value; break;
                    case 4: M10 = value; break; case 5: M11 = value; break; case 6: M12 = value; break; case 7: M13 = value; break;
                    case 8: M20 = value; break; case 9: M21 = value; break; case 10: M22 = value; break; case 11: M23 = value; break;
                    case 12: M30 = value; break; case 13: M31 = value; break; case 14: M32 = value; break; case 15: M33 = value; break;
                    default: throw new IndexOutOfRangeException();
                }
            }
        }
        public static Transform Identity => new Transform(1.0);
        public static Transform Unset { get { var t = new Transform(); for (int i = 0; i < 16; i++) t[i / 4, i % 4] = RhinoMath.UnsetValue; return t; } }
        public bool IsValid { get { for (int i = 0; i < 16; i++) if (!RhinoMath.IsValidDouble(this[i / 4, i % 4])) return false; return true; } }
        public static Transform Translation(Vector3d motion) => Translation(motion.X, motion.Y, motion.Z);
        public static Transform Translation(double dx, double dy, double dz) { var t = Identity; t.M03 = dx; t.M13 = dy; t.M23 = dz; return t; }
        public static Transform Scale(Point3d anchor, double scaleFactor) => Scale(new Plane(anchor, Vector3d.XAxis, Vector3d.YAxis), scaleFactor, scaleFactor, scaleFactor);
        public static Transform Scale(Plane plane, double xScaleFactor, double yScaleFactor, double zScaleFactor)
        {
            var s = Identity; s.M00 = xScaleFactor; s.M11 = yScaleFactor; s.M22 = zScaleFactor;
            return ChangeBasis(plane, Plane.WorldXY) * s * ChangeBasis(Plane.WorldXY, plane);
        }
        public static Transform Rotation(double angleRadians, Vector3d rotationAxis, Point3d rotationCenter) => Rotation(Math.Sin(angleRadians), Math.Cos(angleRadians), rotationAxis, rotationCenter);
        static Transform Rotation(double sinAngle, double cosAngle, Vector3d rotationAxis, Point3d rotationCenter)
        {
            var a = rotationAxis; if (!a.Unitize()) return Identity;
            double s = sinAngle, c = cosAngle, t = 1 - c, x = a.X, y = a.Y, z = a.Z;
            var r = Identity;
            r.M00 = t * x * x + c; r.M01 = t * x * y - s * z; r.M02 = t * x * z + s * y;
            r.M10 = t * x * y + s * z; r.M11 = t * y * y + c; r.M12 = t * y * z - s * x;
            r.M20 = t * x * z - s * y; r.M21 = t * y * z + s * x; r.M22 = t * z * z + c;
            var o = rotationCenter;
            r.M03 = o.X - (r.M00 * o.X + r.M01 * o.Y + r.M02 * o.Z);
            r.M13 = o.Y - (r.M10 * o.X + r.M11 * o.Y + r.M12 * o.Z);
            r.M23 = o.Z - (r.M20 * o.X + r.M21 * o.Y + r.M22 * o.Z);
            return r;
        }
        public static Transform Rotation(Vector3d startDirection, Vector3d endDirection, Point3d rotationCenter)
        {
            var a = startDirection; var b = endDirection;
            if (!a.Unitize() || !b.Unitize()) return Identity;
            var axis = Vector3d.CrossProduct(a, b); double s = axis.Length, c = a * b;
            if (s <= RhinoMath.ZeroTolerance)
            {
                if (c > 0) return Identity;
                axis.PerpendicularTo(a); return Rotation(0.0, -1.0, axis, rotationCenter);
            }
            return Rotation(s, c, axis, rotationCenter);
        }
        public static Transform PlaneToPlane(Plane plane0, Plane plane1) => ChangeBasis(plane1, Plane.WorldXY) * ChangeBasis(Plane.WorldXY, plane0);
        // maps coordinates relative to plane0 into coordinates relative to plane1
        public static Transform ChangeBasis(Plane plane0, Plane plane1)
        {
            // world from plane0 coordinates
            var f = Identity;
            f.M00 = plane0.XAxis.X; f.M01 = plane0.YAxis.X; f.M02 = plane0.ZAxis.X; f.M03 = plane0.Origin.X;
            f.M10 = plane0.XAxis.Y; f.M11 = plane0.YAxis.Y; f.M12 = plane0.ZAxis.Y; f.M13 = plane0.Origin.Y;
            f.M20 = plane0.XAxis.Z; f.M21 = plane0.YAxis.Z; f.M22 = plane0.ZAxis.Z; f.M23 = plane0.Origin.Z;
            // plane1 coordinates from world (frame is orthonormal, so the inverse is the transpose)
            var g = Identity; Vector3d x = plane1.XAxis, y = plane1.YAxis, z = plane1.ZAxis; var o = (Vector3d)plane1.Origin;
            g.M00 = x.X; g.M01 = x.Y; g.M02 = x.Z; g.M03 = -(x * o);
            g.M10 = y.X; g.M11 = y.Y; g.M12 = y.Z; g.M13 = -(y * o);
            g.M20 = z.X; g.M21 = z.Y; g.M22 = z.Z; g.M23 = -(z * o);
            return g * f;
        }
        public static Transform ChangeBasis(Vector3d initialBasisX, Vector3d initialBasisY, Vector3d initialBasisZ, Vector3d finalBasisX, Vector3d finalBasisY, Vector3d finalBasisZ)
        {
            // columns of the initial basis expressed in the final basis
            var f = Identity; f.M00 = initialBasisX.X; f.M01 = initialBasisY.X; f.M02 = initialBasisZ.X; f.M10 = initialBasisX.Y; f.M11 = initialBasisY.Y; f.M12 = initialBasisZ.Y; f.M20 = initialBasisX.Z; f.M21 = initialBasisY.Z; f.M22 = initialBasisZ.Z;
            var g = Identity; g.M00 = finalBasisX.X; g.M01 = finalBasisY.X; g.M02 = finalBasisZ.X; g.M10 = finalBasisX.Y; g.M11 = finalBasisY.Y; g.M12 = finalBasisZ.Y; g.M20 = finalBasisX.Z; g.M21 = finalBasisY.Z; g.M22 = finalBasisZ.Z;
            return g.TryGetInverse(out Transform gi) ? gi * f : Unset;
        }
        public static Transform PlanarProjection(Plane plane)
        {
            var n = plane.ZAxis; n.Unitize(); var o = (Vector3d)plane.Origin; double d = n * o;
            var t = Identity;
            t.M00 = 1 - n.X * n.X; t.M01 = -n.X * n.Y; t.M02 = -n.X * n.Z; t.M03 = d * n.X;
            t.M10 = -n.Y * n.X; t.M11 = 1 - n.Y * n.Y; t.M12 = -n.Y * n.Z; t.M13 = d * n.Y;
            t.M20 = -n.Z * n.X; t.M21 = -n.Z * n.Y; t.M22 = 1 - n.Z * n.Z; t.M23 = d * n.Z;
            return t;
        }
        public static Transform Mirror(Point3d pointOnMirrorPlane, Vector3d normalToMirrorPlane)
        {
            var n = normalToMirrorPlane; if (!n.Unitize()) return Identity;
            var o = (Vector3d)pointOnMirrorPlane; double d = n * o;
            var t = Identity;
            t.M00 = 1 - 2 * n.X * n.X; t.M01 = -2 * n.X * n.Y; t.M02 = -2 * n.X * n.Z; t.M03 = 2 * d * n.X;
            t.M10 = -2 * n.Y * n.X; t.M11 = 1 - 2 * n.Y * n.Y; t.M12 = -2 * n.Y * n.Z; t.M13 = 2 * d * n.Y;
            t.M20 = -2 * n.Z * n.X; t.M21 = -2 * n.Z * n.Y; t.M22 = 1 - 2 * n.Z * n.Z; t.M23 = 2 * d * n.Z;
            return t;
        }
        public static Transform Mirror(Plane mirrorPlane) => Mirror(mirrorPlane.Origin, mirrorPlane.ZAxis);
        // plane's x, y, z axes go to the given vectors; the plane origin stays put
        public static Transform Shear(Plane plane, Vector3d x, Vector3d y, Vector3d z)
        {
            var s = Identity;
            s.M00 = x.X; s.M01 = y.X; s.M02 = z.X; s.M10 = x.Y; s.M11 = y.Y; s.M12 = z.Y; s.M20 = x.Z; s.M21 = y.Z; s.M22 = z.Z;
            return ChangeBasis(plane, Plane.WorldXY) * s * ChangeBasis(Plane.WorldXY, plane);
        }
        public static Transform Multiply(Transform a, Transform b) => a * b;
        public static Transform operator *(Transform a, Transform b)
        {
            var r = new Transform();
            for (int i = 0; i < 4; i++) for (int j = 0; j < 4; j++)
                r[i, j] = a[i, 0] * b[0, j] + a[i, 1] * b[1, j] + a[i, 2] * b[2, j] + a[i, 3] * b[3, j];
            return r;
        }
        public bool TryGetInverse(out Transform inverse)
        {
            // Gauss-Jordan with partial pivoting
            var a = new double[4, 8];
            for (int i = 0; i < 4; i++) { for (int j = 0; j < 4; j++) a[i, j] = this[i, j]; a[i, 4 + i] = 1; }
            inverse = new Transform();
            for (int c = 0; c < 4; c++)
            {
                int p = c; for (int r = c + 1; r < 4; r++) if (Math.Abs(a[r, c]) > Math.Abs(a[p, c])) p = r;
                if (Math.Abs(a[p, c]) < 1e-300) return false;
                if (p != c) for (int j = 0; j < 8; j++) { double t = a[c, j]; a[c, j] = a[p, j]; a[p, j] = t; }
                double inv = 1.0 / a[c, c]; for (int j = 0; j < 8; j++) a[c, j] *= inv;
                for (int r = 0; r < 4; r++) if (r != c && a[r, c] != 0) { double f = a[r, c]; for (int j = 0; j < 8; j++) a[r, j] -= f * a[c, j]; }
            }
            for (int i = 0; i < 4; i++) for (int j = 0; j < 4; j++) inverse[i, j] = a[i, 4 + j];
            return true;
        }
        public static bool operator ==(Transform a, Transform b) { for (int i = 0; i < 16; i++) if (a[i / 4, i % 4] != b[i / 4, i % 4]) return false; return true; }
        public static bool operator !=(Transform a, Transform b) => !(a == b);
        public bool Equals(Transform o) => this == o;
        public override bool Equals(object obj) => obj is Transform t && this == t;
        public override int GetHashCode() { int h = 0; for (int i = 0; i < 16; i++) h = h * 31 + this[i / 4, i % 4].GetHashCode(); return h; }
        public override string ToString()
        {
            var sb = new System.Text.StringBuilder();
            for (int i = 0; i < 4; i++) { if (i > 0) sb.Append(", "); sb.Append(string.Format(CultureInfo.InvariantCulture, "R{0}=({1}, {2}, {3}, {4})", i, this[i, 0], this[i, 1], this[i, 2], this[i, 3])); }
            return sb.ToString();
        }
    }
}
