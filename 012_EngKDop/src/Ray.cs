/*
 * Tests a ray against a polygon's plane: the Newell normal and the first vertex define the plane,
 * the ray parameter t gives the hit point, and a check against the vertices' axis-aligned box
 * decides whether the hit counts.
 */
using System;
using System.Linq;

namespace Eng_KDop
{
    public class Ray
    {
        public XYZ origin;
        public XYZ direction;

        public Ray(XYZ origin, XYZ direction)
        {
            this.origin = origin;
            this.direction = direction;
        }

        /// <summary>
        /// Example: origin (0.5,0.5,5), direction (0,0,-1) and the unit square at z=0 give normal
        /// (0,0,1), t=5 and hit (0.5,0.5,0). z is not strictly inside the flat box, but x and y
        /// are, so two of three passes and the result is true with distance 5.
        /// </summary>
        public bool planeIntersection(XYZ[] vertexArray, out double distance)
        {
            distance = double.MaxValue;
            XYZ normal = XYZ.FindNormalFromVertices(vertexArray);

            double dotDir = direction.DotProduct(normal);
            bool isIntersect = false;

            // Rounding to four places treats a ray almost parallel to the plane as a miss.
            if (Math.Round(dotDir, 4) != 0)
            {
                double planeD = GetDFromVertArray(vertexArray, normal);

                double t = -(origin.DotProduct(normal) + planeD) / dotDir;
                if (t > 0)
                {
                    XYZ hitPoint = origin + t * direction;

                    double[] yaxis = new double[vertexArray.Count()];
                    double[] xaxis = new double[vertexArray.Count()];
                    double[] zaxis = new double[vertexArray.Count()];

                    for (int i = 0; i < vertexArray.Count(); i++)
                    {
                        yaxis[i] = vertexArray[i].Y;
                        xaxis[i] = vertexArray[i].X;
                        zaxis[i] = vertexArray[i].Z;
                    }

                    XYZ max = new XYZ(xaxis.Max(), yaxis.Max(), zaxis.Max());
                    XYZ min = new XYZ(xaxis.Min(), yaxis.Min(), zaxis.Min());

                    if (AtLeastTwo(hitPoint.X > min.X && hitPoint.X < max.X, hitPoint.Y > min.Y && hitPoint.Y < max.Y, hitPoint.Z > min.Z && hitPoint.Z < max.Z))
                    {
                        isIntersect = true;
                    }
                    else
                    {
                        isIntersect = false;
                    }

                    // Set for any hit in front of the origin, even when the box test fails;
                    // otherwise distance stays double.MaxValue.
                    distance = t;
                }
            }

            return isIntersect;
        }

        public static bool AtLeastTwo(bool a, bool b, bool c)
        {
            return (a && b) || (a && c) || (b && c);
        }

        public static double GetDFromVertArray(XYZ[] vertexArray, XYZ normal)
        {
            // D makes n·p + D zero on the plane; it reads vertex 0, so the array must not be
            // empty.
            return -(normal.X * vertexArray[0].X + normal.Y * vertexArray[0].Y + normal.Z * vertexArray[0].Z);
        }

        public static double VectorMagnitude(XYZ source)
        {
            return Math.Sqrt(source.X * source.X + source.Y * source.Y + source.Z * source.Z);
        }
    }
}
