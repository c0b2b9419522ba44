// Stand-in for WPF's System.Windows.Media.Media3D value types (PresentationCore), for runs and tests under Mono.
using System;

namespace System.Windows.Media.Media3D
{
    public struct Point3D
    {
        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }
        public Point3D(double x, double y, double z) { X = x; Y = y; Z = z; }
        public static Vector3D operator -(Point3D a, Point3D b) => new Vector3D(a.X - b.X, a.Y - b.Y, a.Z - b.Z);
        public static explicit operator Vector3D(Point3D p) => new Vector3D(p.X, p.Y, p.Z);
        /// <summary>
        /// Formats with the invariant culture and comma separators, and Vector3D does the same. WPF
        /// uses the current culture, whose separator becomes a semicolon where the decimal mark is
        /// a comma.
        /// </summary>
        public override string ToString() => FormattableString.Invariant($"{X},{Y},{Z}");
    }

    public struct Vector3D
    {
        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }
        public Vector3D(double x, double y, double z) { X = x; Y = y; Z = z; }
        public double Length => Math.Sqrt(X * X + Y * Y + Z * Z);
        public static Vector3D Multiply(Vector3D v, Matrix3D m) => m.Transform(v);
        public static explicit operator Point3D(Vector3D v) => new Point3D(v.X, v.Y, v.Z);
        public override string ToString() => FormattableString.Invariant($"{X},{Y},{Z}");
    }

    /// <summary>
    /// A default Quaternion here is all zeros, unlike WPF, whose default is the identity.
    /// RotationOf then divides by a zero norm and gives NaN.
    /// </summary>
    public struct Quaternion
    {
        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }
        public double W { get; set; }
        public Quaternion(double x, double y, double z, double w) { X = x; Y = y; Z = z; W = w; }
        /// <summary>A rotation of angleInDegrees about axis.</summary>
        public Quaternion(Vector3D axis, double angleInDegrees)
        {
            // A zero-length axis gives NaN components here, where WPF throws
            // InvalidOperationException.
            double half = angleInDegrees * Math.PI / 360, s = Math.Sin(half) / axis.Length;
            X = axis.X * s; Y = axis.Y * s; Z = axis.Z * s; W = Math.Cos(half);
        }

        /// <summary>Spherical interpolation from from (t = 0) to to (t = 1) along the shorter arc, on unit quaternions.</summary>
        public static Quaternion Slerp(Quaternion from, Quaternion to, double t)
        {
            double na = Math.Sqrt(from.X * from.X + from.Y * from.Y + from.Z * from.Z + from.W * from.W);
            double nb = Math.Sqrt(to.X * to.X + to.Y * to.Y + to.Z * to.Z + to.W * to.W);
            double cos = (from.X * to.X + from.Y * to.Y + from.Z * to.Z + from.W * to.W) / (na * nb);
            double sb = cos < 0 ? -1 : 1;
            cos = Math.Min(1, Math.Abs(cos));
            double angle = Math.Acos(cos), sin = Math.Sin(angle);
            double wa = sin < 1e-9 ? 1 - t : Math.Sin((1 - t) * angle) / sin;
            double wb = (sin < 1e-9 ? t : Math.Sin(t * angle) / sin) * sb;
            return new Quaternion(wa * from.X / na + wb * to.X / nb, wa * from.Y / na + wb * to.Y / nb,
                                  wa * from.Z / na + wb * to.Z / nb, wa * from.W / na + wb * to.W / nb);
        }
    }

    /// <summary>Row-vector convention, as WPF: a point p maps to p * M, the offsets in the fourth row.</summary>
    public struct Matrix3D
    {
        public double M11 { get; set; }
        public double M12 { get; set; }
        public double M13 { get; set; }
        public double M14 { get; set; }
        public double M21 { get; set; }
        public double M22 { get; set; }
        public double M23 { get; set; }
        public double M24 { get; set; }
        public double M31 { get; set; }
        public double M32 { get; set; }
        public double M33 { get; set; }
        public double M34 { get; set; }
        public double OffsetX { get; set; }
        public double OffsetY { get; set; }
        public double OffsetZ { get; set; }
        public double M44 { get; set; }

        /// <summary>
        /// A default or new Matrix3D() here is all zeros, unlike WPF, whose default is already the
        /// identity, so start from this property.
        /// </summary>
        public static Matrix3D Identity => new Matrix3D { M11 = 1, M22 = 1, M33 = 1, M44 = 1 };

        public static Matrix3D operator *(Matrix3D a, Matrix3D b) => new Matrix3D
        {
            M11 = a.M11 * b.M11 + a.M12 * b.M21 + a.M13 * b.M31 + a.M14 * b.OffsetX,
            M12 = a.M11 * b.M12 + a.M12 * b.M22 + a.M13 * b.M32 + a.M14 * b.OffsetY,
            M13 = a.M11 * b.M13 + a.M12 * b.M23 + a.M13 * b.M33 + a.M14 * b.OffsetZ,
            M14 = a.M11 * b.M14 + a.M12 * b.M24 + a.M13 * b.M34 + a.M14 * b.M44,
            M21 = a.M21 * b.M11 + a.M22 * b.M21 + a.M23 * b.M31 + a.M24 * b.OffsetX,
            M22 = a.M21 * b.M12 + a.M22 * b.M22 + a.M23 * b.M32 + a.M24 * b.OffsetY,
            M23 = a.M21 * b.M13 + a.M22 * b.M23 + a.M23 * b.M33 + a.M24 * b.OffsetZ,
            M24 = a.M21 * b.M14 + a.M22 * b.M24 + a.M23 * b.M34 + a.M24 * b.M44,
            M31 = a.M31 * b.M11 + a.M32 * b.M21 + a.M33 * b.M31 + a.M34 * b.OffsetX,
            M32 = a.M31 * b.M12 + a.M32 * b.M22 + a.M33 * b.M32 + a.M34 * b.OffsetY,
            M33 = a.M31 * b.M13 + a.M32 * b.M23 + a.M33 * b.M33 + a.M34 * b.OffsetZ,
            M34 = a.M31 * b.M14 + a.M32 * b.M24 + a.M33 * b.M34 + a.M34 * b.M44,
            OffsetX = a.OffsetX * b.M11 + a.OffsetY * b.M21 + a.OffsetZ * b.M31 + a.M44 * b.OffsetX,
            OffsetY = a.OffsetX * b.M12 + a.OffsetY * b.M22 + a.OffsetZ * b.M32 + a.M44 * b.OffsetY,
            OffsetZ = a.OffsetX * b.M13 + a.OffsetY * b.M23 + a.OffsetZ * b.M33 + a.M44 * b.OffsetZ,
            M44 = a.OffsetX * b.M14 + a.OffsetY * b.M24 + a.OffsetZ * b.M34 + a.M44 * b.M44,
        };

        public void Translate(Vector3D v) => this = this * new Matrix3D { M11 = 1, M22 = 1, M33 = 1, M44 = 1, OffsetX = v.X, OffsetY = v.Y, OffsetZ = v.Z };

        /// <summary>Appends the rotation q: this becomes this * R(q).</summary>
        public void Rotate(Quaternion q) => this = this * RotationOf(q);

        /// <summary>Inverts the matrix in place (Gauss-Jordan with partial pivoting); throws when it is singular.</summary>
        public void Invert()
        {
            var a = new double[,] { { M11, M12, M13, M14 }, { M21, M22, M23, M24 }, { M31, M32, M33, M34 }, { OffsetX, OffsetY, OffsetZ, M44 } };
            var inv = new double[4, 4];
            for (int i = 0; i < 4; i++) inv[i, i] = 1;
            double det = 1;
            for (int c = 0; c < 4; c++)
            {
                int p = c;
                for (int r = c + 1; r < 4; r++) if (Math.Abs(a[r, c]) > Math.Abs(a[p, c])) p = r;
                if (p != c) { Swap(a, p, c); Swap(inv, p, c); det = -det; }
                double d = a[c, c];
                det *= d;
                if (d == 0) break;
                for (int j = 0; j < 4; j++) { a[c, j] /= d; inv[c, j] /= d; }
                for (int r = 0; r < 4; r++)
                {
                    if (r == c || a[r, c] == 0) continue;
                    double f = a[r, c];
                    for (int j = 0; j < 4; j++) { a[r, j] -= f * a[c, j]; inv[r, j] -= f * inv[c, j]; }
                }
            }
            if (Math.Abs(det) < 2.220446049250313e-15) throw new InvalidOperationException("Matrix3D is not invertible.");
            this = new Matrix3D
            {
                M11 = inv[0, 0], M12 = inv[0, 1], M13 = inv[0, 2], M14 = inv[0, 3],
                M21 = inv[1, 0], M22 = inv[1, 1], M23 = inv[1, 2], M24 = inv[1, 3],
                M31 = inv[2, 0], M32 = inv[2, 1], M33 = inv[2, 2], M34 = inv[2, 3],
                OffsetX = inv[3, 0], OffsetY = inv[3, 1], OffsetZ = inv[3, 2], M44 = inv[3, 3]
            };
        }

        static void Swap(double[,] m, int a, int b)
        {
            for (int j = 0; j < 4; j++) { double t = m[a, j]; m[a, j] = m[b, j]; m[b, j] = t; }
        }

        public void RotateAt(Quaternion q, Point3D center)
        {
            Translate(new Vector3D(-center.X, -center.Y, -center.Z));
            this = this * RotationOf(q);
            Translate((Vector3D)center);
        }

        static Matrix3D RotationOf(Quaternion q)
        {
            double n = Math.Sqrt(q.X * q.X + q.Y * q.Y + q.Z * q.Z + q.W * q.W);
            double x = q.X / n, y = q.Y / n, z = q.Z / n, w = q.W / n;
            return new Matrix3D
            {
                M11 = 1 - 2 * (y * y + z * z), M12 = 2 * (x * y + z * w), M13 = 2 * (x * z - y * w),
                M21 = 2 * (x * y - z * w), M22 = 1 - 2 * (x * x + z * z), M23 = 2 * (y * z + x * w),
                M31 = 2 * (x * z + y * w), M32 = 2 * (y * z - x * w), M33 = 1 - 2 * (x * x + y * y), M44 = 1
            };
        }

        /// <summary>
        /// Ignores M14, M24, M34 and M44, so no perspective divide takes place. WPF divides by the
        /// resulting w when the matrix is not affine.
        /// </summary>
        public Point3D Transform(Point3D p) => new Point3D(
            p.X * M11 + p.Y * M21 + p.Z * M31 + OffsetX,
            p.X * M12 + p.Y * M22 + p.Z * M32 + OffsetY,
            p.X * M13 + p.Y * M23 + p.Z * M33 + OffsetZ);

        public Vector3D Transform(Vector3D v) => new Vector3D(
            v.X * M11 + v.Y * M21 + v.Z * M31,
            v.X * M12 + v.Y * M22 + v.Z * M32,
            v.X * M13 + v.Y * M23 + v.Z * M33);
    }
}
