// A stand-in for WPF's System.Windows.Media.Media3D.Matrix3D (Mono has no WPF): only the members 002/012 call.
// WPF semantics kept: row vectors (p * M, offsets in the fourth row), a default value is Identity,
// Append multiplies on the right, Invert throws InvalidOperationException when singular.
using System;

namespace System.Windows.Media.Media3D
{
    public struct Matrix3D
    {
        // The diagonal reads as 1 until the matrix is first written, so default(Matrix3D) is Identity.
        private double _m11, _m22, _m33, _m44;
        /// <summary>
        /// Equals and GetHashCode come from ValueType in this stub, so they compare this flag and
        /// the stored fields. Identity has the flag unset and the diagonal stored as 0, so it is
        /// unequal here to a matrix built from the same sixteen values, while WPF's Matrix3D.Equals
        /// compares the matrices by value and finds them equal.
        /// </summary>
        private bool _written;

        private void Materialize()
        {
            if (_written) return;
            _m11 = _m22 = _m33 = _m44 = 1;
            _written = true;
        }

        public Matrix3D(double m11, double m12, double m13, double m14,
                        double m21, double m22, double m23, double m24,
                        double m31, double m32, double m33, double m34,
                        double offsetX, double offsetY, double offsetZ, double m44) : this()
        {
            M11 = m11; M12 = m12; M13 = m13; M14 = m14;
            M21 = m21; M22 = m22; M23 = m23; M24 = m24;
            M31 = m31; M32 = m32; M33 = m33; M34 = m34;
            OffsetX = offsetX; OffsetY = offsetY; OffsetZ = offsetZ; M44 = m44;
        }

        public static Matrix3D Identity { get { return new Matrix3D(); } }

        public double M11 { get { return _written ? _m11 : 1; } set { Materialize(); _m11 = value; } }
        public double M12 { get; set; }
        public double M13 { get; set; }
        public double M14 { get; set; }
        public double M21 { get; set; }
        public double M22 { get { return _written ? _m22 : 1; } set { Materialize(); _m22 = value; } }
        public double M23 { get; set; }
        public double M24 { get; set; }
        public double M31 { get; set; }
        public double M32 { get; set; }
        public double M33 { get { return _written ? _m33 : 1; } set { Materialize(); _m33 = value; } }
        public double M34 { get; set; }
        public double OffsetX { get; set; }
        public double OffsetY { get; set; }
        public double OffsetZ { get; set; }
        public double M44 { get { return _written ? _m44 : 1; } set { Materialize(); _m44 = value; } }

        public bool IsIdentity
        {
            get
            {
                double[] m = ToArray();
                for (int i = 0; i < 16; i++)
                    if (m[i] != (i % 5 == 0 ? 1.0 : 0.0)) return false;
                return true;
            }
        }

        public void Append(Matrix3D matrix) { this = this * matrix; }

        public void Rotate(Quaternion q)
        {
            double x = q.X, y = q.Y, z = q.Z, w = q.W;
            Append(new Matrix3D(
                1 - 2 * (y * y + z * z), 2 * (x * y + w * z), 2 * (x * z - w * y), 0,
                2 * (x * y - w * z), 1 - 2 * (x * x + z * z), 2 * (y * z + w * x), 0,
                2 * (x * z + w * y), 2 * (y * z - w * x), 1 - 2 * (x * x + y * y), 0,
                0, 0, 0, 1));
        }

        public Point3D Transform(Point3D p)
        {
            double[] m = ToArray();
            double x = p.X * m[0] + p.Y * m[4] + p.Z * m[8] + m[12];
            double y = p.X * m[1] + p.Y * m[5] + p.Z * m[9] + m[13];
            double z = p.X * m[2] + p.Y * m[6] + p.Z * m[10] + m[14];
            double w = p.X * m[3] + p.Y * m[7] + p.Z * m[11] + m[15];
            if (w != 1.0) { x /= w; y /= w; z /= w; }
            return new Point3D(x, y, z);
        }

        public void Invert()
        {
            double[] a = ToArray();
            double[] inv = new double[16];
            // Inverse by Gauss-Jordan elimination with partial pivoting on [a | I].
            double[,] g = new double[4, 8];
            double det = 1;
            for (int r = 0; r < 4; r++)
                for (int c = 0; c < 4; c++) { g[r, c] = a[r * 4 + c]; g[r, c + 4] = r == c ? 1 : 0; }
            for (int col = 0; col < 4; col++)
            {
                int pivot = col;
                for (int r = col + 1; r < 4; r++)
                    if (Math.Abs(g[r, col]) > Math.Abs(g[pivot, col])) pivot = r;
                if (g[pivot, col] == 0 || double.IsNaN(g[pivot, col]))
                    throw new InvalidOperationException("Matrix3D is not invertible.");
                det *= pivot == col ? g[pivot, col] : -g[pivot, col];
                for (int c = 0; c < 8; c++) { double t = g[col, c]; g[col, c] = g[pivot, c]; g[pivot, c] = t; }
                double d = g[col, col];
                for (int c = 0; c < 8; c++) g[col, c] /= d;
                for (int r = 0; r < 4; r++)
                {
                    if (r == col || g[r, col] == 0) continue;
                    double f = g[r, col];
                    for (int c = 0; c < 8; c++) g[r, c] -= f * g[col, c];
                }
            }
            // As in WPF, a determinant within 10 * DBL_EPSILON of zero counts as singular.
            if (Math.Abs(det) < 10.0 * 2.2204460492503131e-16)
                throw new InvalidOperationException("Matrix3D is not invertible.");
            for (int r = 0; r < 4; r++)
                for (int c = 0; c < 4; c++) inv[r * 4 + c] = g[r, c + 4];
            this = FromArray(inv);
        }

        public static Matrix3D operator *(Matrix3D left, Matrix3D right)
        {
            double[] a = left.ToArray(), b = right.ToArray(), p = new double[16];
            for (int r = 0; r < 4; r++)
                for (int c = 0; c < 4; c++)
                    p[r * 4 + c] = a[r * 4] * b[c] + a[r * 4 + 1] * b[4 + c] + a[r * 4 + 2] * b[8 + c] + a[r * 4 + 3] * b[12 + c];
            return FromArray(p);
        }

        private double[] ToArray()
        {
            return new[] { M11, M12, M13, M14, M21, M22, M23, M24, M31, M32, M33, M34, OffsetX, OffsetY, OffsetZ, M44 };
        }

        private static Matrix3D FromArray(double[] m)
        {
            return new Matrix3D(m[0], m[1], m[2], m[3], m[4], m[5], m[6], m[7], m[8], m[9], m[10], m[11], m[12], m[13], m[14], m[15]);
        }
    }
}
