/*
 * Stateless geometry helpers over Vector3 arrays: a flatness test for a vertex loop, an even-odd
 * point-in-polygon test in the XY plane, and a builder that turns a Rectangle into a closed
 * five-point outline whose last point repeats the first.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace IXRARIX.BaseDesigner.Drawing
{
    public static class GeometryUtilities
    {
        public static bool IsPlanar(Vector3[] verts, double planarTolerance)
        {
            // Empty input has no plane, and up to three points always lie in one, so only longer
            // loops are measured.
            if (verts.Length == 0)
            {
                return false;
            }
            else if (verts.Length <= 3)
            {
                return true;
            }
            else
            {
                // Newell's method: the normal is summed over every edge, including the closing
                // edge from the last vertex back to the first.
                Vector3 normal = new Vector3();

                for (int i = 0; i < verts.Length; i++)
                {
                    normal.X += (verts[i].Z + verts[(i + 1) % verts.Length].Z) * (verts[i].Y - verts[(i + 1) % verts.Length].Y);
                    normal.Y += (verts[i].X + verts[(i + 1) % verts.Length].X) * (verts[i].Z - verts[(i + 1) % verts.Length].Z);
                    normal.Z += (verts[i].Y + verts[(i + 1) % verts.Length].Y) * (verts[i].X - verts[(i + 1) % verts.Length].X);
                }

                if (normal.Magnitude == 0)
                {
                    return false;
                }
                // Normalizing makes n·p + h a true distance, so it can be compared directly with
                // planarTolerance.
                normal.Normalize();
                double h = -normal.DotProduct(verts[0]);
                for (int i = 0; i < verts.Length; i++)
                {
                    if (Math.Abs(normal.DotProduct(verts[i]) + h) > planarTolerance)
                    {
                        return false;
                    }
                }

                return true;
            }
        }

        public static bool IsPointInPolygon(Vector3[] polygon, Vector3 testPoint)
        {
            bool result = false;
            // j trails i, so each pass tests the edge from polygon[j] to polygon[i], starting with
            // the closing edge; an empty array skips the loop and returns false.
            int j = polygon.Count() - 1;
            for (int i = 0; i < polygon.Count(); i++)
            {
                // The half-open Y test skips horizontal and zero-length edges, so the divisor
                // below is never zero.
                if ((polygon[i].Y < testPoint.Y && polygon[j].Y >= testPoint.Y) ||
                    (polygon[j].Y < testPoint.Y && polygon[i].Y >= testPoint.Y))
                {
                    // Each crossing left of the point flips the flag, so an odd count means
                    // inside.
                    if (polygon[i].X + (testPoint.Y - polygon[i].Y) / (polygon[j].Y - polygon[i].Y) * (polygon[j].X - polygon[i].X) < testPoint.X)
                    {
                        result = !result;
                    }
                }
                j = i;
            }
            return result;
        }

        public static Vector3[] GetClosedLinePtsFromRectangle(Drawing.Rectangle rectangle)
        {
            List<Vector3> rectPts = new List<Vector3>();

            // Basepoint is the centre. Base (10,20) with Width 4 and Length 2 gives (8,19),
            // (12,19), (12,21), (8,21) and back to (8,19).
            Vector3 loc = new Vector3(rectangle.Basepoint.X - rectangle.Width / 2, rectangle.Basepoint.Y - rectangle.Length / 2, rectangle.Basepoint.Z);
            rectPts.Add(loc);
            Vector3 loc2 = loc + new Vector3(rectangle.Width, 0, 0);
            Vector3 loc3 = loc2 + new Vector3(0, rectangle.Length, 0);
            Vector3 loc4 = loc3 + new Vector3(-rectangle.Width, 0, 0);
            rectPts.Add(loc2);
            rectPts.Add(loc3);
            rectPts.Add(loc4);
            rectPts.Add(loc);
            if (rectangle.Orientation != 0)
            {
                Polyline rectPll = new Polyline(-1, rectPts.ToArray());
                rectPll.Rotate(rectangle.Basepoint, rectangle.Orientation);
                return rectPll.Vertices;
            }

            return rectPts.ToArray();
        }

    }
}
