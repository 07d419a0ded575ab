/*
 * Holds a three-component double vector with addition, subtraction, negation, scaling, dot and
 * cross products, length, distance and exact component-wise equality. It is a mutable struct:
 * Normalize changes the value in place, while the operators and static methods return new vectors.
 * Equals, the equality operators, IsEqualVector and the hash all compare the three components.
 */
using System;
using ProtoBuf;

namespace IXRARIX.BaseDesigner.Drawing
{
    /// <summary>
    /// A point or direction in drawing space. Stored by protobuf as fields 1 (X), 2 (Y) and 3 (Z).
    /// </summary>
    [ProtoContract]
    public struct Vector3
    {
        [ProtoMember(1)]
        public double X;
        [ProtoMember(2)]
        public double Y;
        [ProtoMember(3)]
        public double Z;

        public Vector3(double x, double y, double z)
        {
            X = x;
            Y = y;
            Z = z;
        }

        public double Magnitude
        {
            get { return Math.Sqrt(X * X + Y * Y + Z * Z); }
        }

        /// <summary>
        /// Scales in place to length 1 by dividing each component by the magnitude, e.g. (3,0,4)
        /// with magnitude 5 becomes (0.6,0,0.8).
        /// </summary>
        public void Normalize()
        {
            double m = Magnitude;
            X /= m;
            Y /= m;
            Z /= m;
        }

        public double DotProduct(Vector3 v)
        {
            return DotProduct(this, v);
        }

        public Vector3 CrossProduct(Vector3 v)
        {
            return CrossProduct(this, v);
        }

        public static double DotProduct(Vector3 a, Vector3 b)
        {
            return a.X * b.X + a.Y * b.Y + a.Z * b.Z;
        }

        public static Vector3 CrossProduct(Vector3 a, Vector3 b)
        {
            // The result is perpendicular to both inputs, e.g. (1,0,0) crossed with (0,1,0) gives
            // (0,0,1); swapping the arguments negates the result.
            return new Vector3(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X);
        }

        public static double Distance(Vector3 a, Vector3 b)
        {
            // Length of the difference, e.g. (1,2,2) and the origin are 3 apart.
            return (a - b).Magnitude;
        }

        public static bool IsEqualVector(Vector3 a, Vector3 b)
        {
            return a == b;
        }

        public static Vector3 operator +(Vector3 a, Vector3 b)
        {
            return new Vector3(a.X + b.X, a.Y + b.Y, a.Z + b.Z);
        }

        public static Vector3 operator -(Vector3 a, Vector3 b)
        {
            return new Vector3(a.X - b.X, a.Y - b.Y, a.Z - b.Z);
        }

        public static Vector3 operator -(Vector3 a)
        {
            return new Vector3(-a.X, -a.Y, -a.Z);
        }

        public static Vector3 operator *(Vector3 a, double s)
        {
            return new Vector3(a.X * s, a.Y * s, a.Z * s);
        }

        public static Vector3 operator *(double s, Vector3 a)
        {
            return a * s;
        }

        public static Vector3 operator /(Vector3 a, double s)
        {
            return new Vector3(a.X / s, a.Y / s, a.Z / s);
        }

        public static bool operator ==(Vector3 a, Vector3 b)
        {
            // Components are compared exactly with no tolerance, so vectors reached by different
            // arithmetic can differ in the last bit and compare unequal.
            return a.X == b.X && a.Y == b.Y && a.Z == b.Z;
        }

        public static bool operator !=(Vector3 a, Vector3 b)
        {
            return !(a == b);
        }

        public override bool Equals(object obj)
        {
            // Any object that is not a Vector3, including null, gives false.
            return obj is Vector3 && this == (Vector3)obj;
        }

        public override int GetHashCode()
        {
            // The shifts make swapped components, such as (1,2,0) and (2,1,0), usually hash
            // differently.
            return X.GetHashCode() ^ (Y.GetHashCode() << 2) ^ (Z.GetHashCode() >> 2);
        }
    }
}
