using System;

namespace DisplayMath.TorteDex
{
    /// <summary>
    /// Projection helpers for points onto planes and lines.
    /// </summary>
    public static class Project
    {
        /// <summary>
        /// Projects a point onto a plane.
        /// </summary>
        /// <param name="point"></param>
        /// <param name="projectionDirection"></param>
        /// <param name="planeOrigin"></param>
        /// <param name="planeNormal"></param>
        /// <param name="projectedPoint"></param>
        /// <returns></returns>
        public static bool Point2Plane(Vector3 point, Vector3 projectionDirection, Vector3 planeOrigin, Vector3 planeNormal, out Vector3 projectedPoint)
        {
            // A zero dot product means the direction runs parallel to the plane, so no hit exists
            // and the point comes back unchanged.
            double denominator = Vector3.Dot(planeNormal, projectionDirection);
            if (denominator == 0.0)
            {
                projectedPoint = point;
                return false;
            }
            // t is scaled for the raw direction, and it is applied to the raw direction
            // below.
            double t = (Vector3.Dot(planeNormal, planeOrigin) - Vector3.Dot(planeNormal, point)) / denominator;
            projectedPoint = point + projectionDirection * t;
            return true;
        }

        /// <summary>
        /// Projects a point onto the line through two points.
        /// </summary>
        /// <param name="point"></param>
        /// <param name="linePoint1"></param>
        /// <param name="linePoint2"></param>
        /// <returns></returns>
        public static Vector3 Point2Line(Vector3 point, Vector3 linePoint1, Vector3 linePoint2)
        {
            // Parameter is dot(p - a, b - a) / |b - a|^2; for a=(0,0,0), b=(2,0,0), p=(1,5,0) it
            // is 0.5, giving (1,0,0). Equal line points divide by zero.
            return linePoint1 + Vector3.Dot(point - linePoint1, linePoint2 - linePoint1) / Math.Pow((linePoint2 - linePoint1).Length, 2) * (linePoint2 - linePoint1);
        }
    }
}
