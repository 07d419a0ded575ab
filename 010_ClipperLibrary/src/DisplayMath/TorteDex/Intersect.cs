/*
 * Finds where two lines meet, each line given by two points, by computing the closest point on
 * each infinite line and averaging the two.
 */
using System;

namespace DisplayMath.TorteDex
{
    public static class Intersect
    {
        /// <summary>
        /// Calculates the point of intersection between two lines
        /// </summary>
        public static bool LineLine(Vector3 line1Point1, Vector3 line1Point2,
            Vector3 line2Point1, Vector3 line2Point2, out Vector3 intersectionPoint)
        {
            double tolerance = 1.0e-5;

            Vector3 pointA;
            Vector3 pointB;
            intersectionPoint = pointA = pointB = new Vector3();

            Vector3 u = line1Point1;
            Vector3 v = line1Point2;
            Vector3 w = line2Point1;
            Vector3 x = line2Point2;

            Vector3 w0 = u - w;
            Vector3 w1 = x - w;
            // If either line's two points are closer than 1e-5, that line has no direction and the
            // method returns false.
            if (w1.Length < tolerance)
            {
                return false;
            }

            Vector3 w2 = v - u;
            if (w2.Length < tolerance)
            {
                return false;
            }

            double a = w0.X * w1.X + w0.Y * w1.Y + w0.Z * w1.Z;
            double b = w1.X * w2.X + w1.Y * w2.Y + w1.Z * w2.Z;
            double c = w0.X * w2.X + w0.Y * w2.Y + w0.Z * w2.Z;
            double d = w1.X * w1.X + w1.Y * w1.Y + w1.Z * w1.Z;
            // e equals |w2|²|w1|² minus the square of their dot product, which is zero for
            // parallel directions; the 0.01 cutoff is absolute, so whether it triggers depends on
            // the segment lengths.
            double e = (w2.X * w2.X + w2.Y * w2.Y + w2.Z * w2.Z) * d - b * b;
            double f = (a * b) - (c * d);

            // Lines are parallel
            if (Math.Abs(e) < 0.01)
            {
                return false;
            }

            double sc = f / e;
            double tc = (a + b * sc) / d;

            pointA.X = u.X + sc * w2.X;
            pointA.Y = u.Y + sc * w2.Y;
            pointA.Z = u.Z + sc * w2.Z;

            pointB.X = w.X + tc * w1.X;
            pointB.Y = w.Y + tc * w1.Y;
            pointB.Z = w.Z + tc * w1.Z;

            intersectionPoint = (pointA + pointB) / 2;

            return true;
        }
    }
}
