/*
 * Stores a 4x4 matrix in sixteen fields and builds scale, translation and axis-angle rotation
 * matrices laid out for row vectors, as Vector3.TransformPosition reads them. Inverted copies the
 * fields into a 4x8 grid beside an identity block. It reduces the left half to identity with row
 * swaps and reads the inverse from the right half.
 */
using System;

namespace DisplayMath
{
    /// <summary>
    /// A 4x4 transform for row vectors (p * M): the translation sits in M41..M43.
    /// </summary>
    public struct Matrix4
    {
        public double M11, M12, M13, M14;
        public double M21, M22, M23, M24;
        public double M31, M32, M33, M34;
        public double M41, M42, M43, M44;

        /// <summary>
        /// Scale(1) sets the diagonal to 1 and leaves every other field 0, which is the identity.
        /// </summary>
        public static readonly Matrix4 Identity = Scale(1);

        /// <summary>Uniform scale by the given factor.</summary>
        public static Matrix4 Scale(double scale)
        {
            // Unset fields stay 0, so the result has no translation; Scale(2) doubles x, y and z
            // and keeps w at 1.
            return new Matrix4 { M11 = scale, M22 = scale, M33 = scale, M44 = 1 };
        }

        public static Matrix4 CreateTranslation(Vector3 vector)
        {
            // Starts from Identity so only the fourth row changes; (1, 2, 3) moved by (10, 0, 0)
            // becomes (11, 2, 3).
            Matrix4 result = Identity;
            result.M41 = vector.X;
            result.M42 = vector.Y;
            result.M43 = vector.Z;
            return result;
        }

        /// <summary>Right-handed rotation by angle radians about axis (a unit vector).</summary>
        public static void CreateFromAxisAngle(Vector3 axis, double angle, out Matrix4 result)
        {
            // Example: axis UnitZ gives M11 = c, M12 = s, M21 = -s, M22 = c, so (1, 0, 0) turns to
            // (cos angle, sin angle, 0), counter-clockwise seen from +Z.
            double c = Math.Cos(angle), s = Math.Sin(angle), t = 1 - c;
            double x = axis.X, y = axis.Y, z = axis.Z;
            result = new Matrix4
            {
                M11 = t * x * x + c, M12 = t * x * y + s * z, M13 = t * x * z - s * y,
                M21 = t * x * y - s * z, M22 = t * y * y + c, M23 = t * y * z + s * x,
                M31 = t * x * z + s * y, M32 = t * y * z - s * x, M33 = t * z * z + c,
                M44 = 1
            };
        }

        /// <summary>The inverse, by Gauss-Jordan elimination; a singular matrix throws InvalidOperationException.</summary>
        public Matrix4 Inverted()
        {
            double[,] g = new double[4, 8];
            double[] m = { M11, M12, M13, M14, M21, M22, M23, M24, M31, M32, M33, M34, M41, M42, M43, M44 };
            for (int r = 0; r < 4; r++)
                for (int c = 0; c < 4; c++) { g[r, c] = m[r * 4 + c]; g[r, c + 4] = r == c ? 1 : 0; }
            for (int col = 0; col < 4; col++)
            {
                // Partial pivoting swaps up the row with the largest magnitude in this column,
                // which limits rounding error from the division.
                int pivot = col;
                for (int r = col + 1; r < 4; r++)
                    if (Math.Abs(g[r, col]) > Math.Abs(g[pivot, col])) pivot = r;
                // Only an exact zero pivot throws; a nearly singular matrix still inverts, with
                // very large entries.
                if (g[pivot, col] == 0)
                    throw new InvalidOperationException("Matrix is singular and cannot be inverted.");
                for (int c = 0; c < 8; c++) { double tmp = g[col, c]; g[col, c] = g[pivot, c]; g[pivot, c] = tmp; }
                double d = g[col, col];
                // The pivot row is scaled to a leading 1, and that column is then cleared from the
                // other three rows.
                for (int c = 0; c < 8; c++) g[col, c] /= d;
                for (int r = 0; r < 4; r++)
                {
                    if (r == col) continue;
                    double f = g[r, col];
                    for (int c = 0; c < 8; c++) g[r, c] -= f * g[col, c];
                }
            }
            // Example: Scale(2) inverts to 0.5 in M11, M22 and M33, with M44 left at 1.
            return new Matrix4
            {
                M11 = g[0, 4], M12 = g[0, 5], M13 = g[0, 6], M14 = g[0, 7],
                M21 = g[1, 4], M22 = g[1, 5], M23 = g[1, 6], M24 = g[1, 7],
                M31 = g[2, 4], M32 = g[2, 5], M33 = g[2, 6], M34 = g[2, 7],
                M41 = g[3, 4], M42 = g[3, 5], M43 = g[3, 6], M44 = g[3, 7]
            };
        }
    }
}
