// A stand-in for WPF's System.Windows.Media.Media3D.Vector3D (Mono has no WPF): only the members 002/012 call.
using System;

namespace System.Windows.Media.Media3D
{
    public struct Vector3D
    {
        public Vector3D(double x, double y, double z) { X = x; Y = y; Z = z; }

        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }

        public double Length { get { return Math.Sqrt(X * X + Y * Y + Z * Z); } }

        // As in WPF, a zero vector gives NaN components.
        public void Normalize() { this = this / Length; }
        public void Negate() { X = -X; Y = -Y; Z = -Z; }

        public static Vector3D Add(Vector3D a, Vector3D b) { return a + b; }
        public static Vector3D Subtract(Vector3D a, Vector3D b) { return a - b; }
        public static Vector3D Multiply(double s, Vector3D v) { return v * s; }
        public static Vector3D Divide(Vector3D v, double s) { return v / s; }
        public static double DotProduct(Vector3D a, Vector3D b) { return a.X * b.X + a.Y * b.Y + a.Z * b.Z; }
        public static Vector3D CrossProduct(Vector3D a, Vector3D b)
        {
            return new Vector3D(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X);
        }

        public static Vector3D operator +(Vector3D a, Vector3D b) { return new Vector3D(a.X + b.X, a.Y + b.Y, a.Z + b.Z); }
        public static Vector3D operator -(Vector3D a, Vector3D b) { return new Vector3D(a.X - b.X, a.Y - b.Y, a.Z - b.Z); }
        public static Vector3D operator -(Vector3D v) { return new Vector3D(-v.X, -v.Y, -v.Z); }
        public static Vector3D operator *(Vector3D v, double s) { return new Vector3D(v.X * s, v.Y * s, v.Z * s); }
        public static Vector3D operator *(double s, Vector3D v) { return v * s; }
        public static Vector3D operator /(Vector3D v, double s) { return v * (1.0 / s); }

        public override int GetHashCode() { return X.GetHashCode() ^ Y.GetHashCode() ^ Z.GetHashCode(); }
    }

    /// <summary>
    /// Only coordinates are kept here; WPF's Point3D also has operators with Vector3D, such as
    /// point minus point giving a vector, which this stub lacks.
    /// </summary>
    public struct Point3D
    {
        public Point3D(double x, double y, double z) { X = x; Y = y; Z = z; }

        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }
    }
}
