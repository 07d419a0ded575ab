/*
 * Provides value-type vector arithmetic: length, normalising, dot and cross products, the usual
 * operators, and TransformPosition, which applies a Matrix4 to a point. Operators return new
 * vectors; only the instance Normalize changes the vector it is called on.
 */
using System;

namespace DisplayMath
{
    /// <summary>
    /// A 3D point or direction in double precision. Points are row vectors: TransformPosition
    /// computes p * M, with the translation in the fourth row of the matrix.
    /// </summary>
    public struct Vector3
    {
        public double X;
        public double Y;
        public double Z;

        public Vector3(double x, double y, double z)
        {
            X = x;
            Y = y;
            Z = z;
        }

        public static readonly Vector3 UnitZ = new Vector3(0, 0, 1);

        public double Length
        {
            // Example: (3, 4, 0) has length 5.
            get { return Math.Sqrt(X * X + Y * Y + Z * Z); }
        }

        public void Normalize()
        {
            // Divides by Length, so a zero vector becomes NaN in every component, because 0/0 is
            // NaN for doubles.
            this = this / Length;
        }

        public static Vector3 Normalize(Vector3 vec)
        {
            // vec is a copy of the caller's struct, so the caller's vector is left unchanged and
            // the normalised copy is returned.
            vec.Normalize();
            return vec;
        }

        public static double Dot(Vector3 left, Vector3 right)
        {
            return left.X * right.X + left.Y * right.Y + left.Z * right.Z;
        }

        public static Vector3 Cross(Vector3 left, Vector3 right)
        {
            // Right-handed: Cross((1, 0, 0), (0, 1, 0)) gives (0, 0, 1).
            return new Vector3(left.Y * right.Z - left.Z * right.Y,
                               left.Z * right.X - left.X * right.Z,
                               left.X * right.Y - left.Y * right.X);
        }

        public static Vector3 TransformPosition(Vector3 pos, Matrix4 mat)
        {
            // Treats the point as having w = 1 so the fourth row adds the translation; the fourth
            // column (M14 to M44) is never read, so there is no perspective divide.
            return new Vector3(pos.X * mat.M11 + pos.Y * mat.M21 + pos.Z * mat.M31 + mat.M41,
                               pos.X * mat.M12 + pos.Y * mat.M22 + pos.Z * mat.M32 + mat.M42,
                               pos.X * mat.M13 + pos.Y * mat.M23 + pos.Z * mat.M33 + mat.M43);
        }

        public static Vector3 operator +(Vector3 left, Vector3 right)
        {
            return new Vector3(left.X + right.X, left.Y + right.Y, left.Z + right.Z);
        }

        public static Vector3 operator -(Vector3 left, Vector3 right)
        {
            return new Vector3(left.X - right.X, left.Y - right.Y, left.Z - right.Z);
        }

        public static Vector3 operator -(Vector3 vec)
        {
            return new Vector3(-vec.X, -vec.Y, -vec.Z);
        }

        public static Vector3 operator *(Vector3 vec, double scale)
        {
            return new Vector3(vec.X * scale, vec.Y * scale, vec.Z * scale);
        }

        public static Vector3 operator *(double scale, Vector3 vec)
        {
            return vec * scale;
        }

        public static Vector3 operator /(Vector3 vec, double scale)
        {
            return new Vector3(vec.X / scale, vec.Y / scale, vec.Z / scale);
        }
    }
}
