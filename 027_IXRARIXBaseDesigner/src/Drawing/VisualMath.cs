using System;

namespace IXRARIX.BaseDesigner.Drawing
{
    public class VisualMath
    {
        public struct Fraction
        {
            public Fraction(int n, int d) : this()
            {
                N = n; D = d;
            }

            public int N { get; private set; }
            public int D { get; private set; }
        }

        /// <summary>
        /// Get distance from a point to a line segment
        /// </summary>
        /// <param name="a">point representing one end of the line segment</param>
        /// <param name="b">point representing the other end of the line segment</param>
        /// <param name="pt">point to test</param>
        public static double DistanceBetweenPtandLineSegment(Vector3 a, Vector3 b, Vector3 pt)
        {
            // Squared segment length; zero means both ends coincide, which would otherwise divide
            // by zero below.
            double l2 = Math.Pow(Vector3.Distance(a, b), 2);
            if (l2 == 0)
            {
                return Vector3.Distance(a, pt); // a==b case
            }
            // t is the projection parameter along a->b: 0 at a, 1 at b.
            double t = Vector3.DotProduct(pt - a, b - a) / l2;
            // Consider the line extending the segment, parameterized as a->b (represented by the t parameter)
            // We find projection of point p onto the line. 
            // It falls where t = [(p-sta)*(stp-sta)] / |stp-sta|^2

            if (t < 0)
            {
                // The projection falls before a, so a is the nearest point of the segment.
                return Vector3.Distance(pt, a);
            }
            else if (t > 1)
            {
                return Vector3.Distance(pt, b);
            }
            Vector3 projection = a + t * (b-a);

            return Vector3.Distance(pt, projection);
        }

        /// <summary>
        /// The distance to an infinite line is |pt-ptOnLine| * sin(angle). If pt lies on ptOnLine,
        /// Normalize acts on a zero vector.
        /// </summary>
        public static double DistanceBetweenPtandLine(Vector3 ptOnLine, Vector3 lineDirection, Vector3 pt)
        {
            Vector3 v1 = ptOnLine - pt;
            double d = v1.Magnitude;
            v1.Normalize();
            lineDirection.Normalize();
            return d * Vector3.CrossProduct(lineDirection, v1).Magnitude;
        }

        public static Vector3 MidPointOfLine(Vector3 pt1, Vector3 pt2)
        {
            Vector3 line = pt2 - pt1;
            // A zero-length line has no direction to normalize, so pt1 is returned.
            if (line != default(Vector3))
            {
                double mag = line.Magnitude;
                line.Normalize();
                return pt1 + (line * mag * 0.5f);
            }

            return pt1;
        }

        public static Vector3 PointProjectedToLine(Vector3 a, Vector3 b, Vector3 pt)
        {
            // No guard for a == b: l2 is zero and t becomes NaN or infinite.
            double l2 = Math.Pow(Vector3.Distance(b, a), 2);
            double t = Vector3.DotProduct(pt - a, b - a) / l2;
            Vector3 projection = a + t * (b - a);
            return projection;
        }

        /// <summary>
        /// Closest points between two infinite 3D lines. Returns their midpoint, which equals the
        /// intersection when the lines meet. False for degenerate or parallel lines.
        /// </summary>
        public static bool CalculateLineLineIntersection(Vector3 line1Point1, Vector3 line1Point2, Vector3 line2Point1, Vector3 line2Point2, out Vector3 midPointIntersection)
        {
            double EPS = 0.00001;

            Vector3 closestPt1 = new Vector3();
            Vector3 closestPt2 = new Vector3();
            Vector3 line1point1 = line1Point1;
            Vector3 line1point2 = line1Point2;
            Vector3 line2point1 = line2Point1;
            Vector3 line2point2 = line2Point2;
            midPointIntersection = new Vector3();

            Vector3 p1 = line1point1;
            Vector3 p2 = line1point2;
            Vector3 q1 = line2point1;
            Vector3 q2 = line2point2;

            //calculate some intermediarry vectors

            Vector3 p13 = p1 - q1;
            Vector3 p43 = q2 - q1;
            // The second line is shorter than EPS, so it has no usable direction.
            if (p43.Magnitude < EPS)
            {
                return false;
            }

            Vector3 p21 = p2 - p1;
            if (p21.Magnitude < EPS)
            {
                return false;
            }

            Double d1343 = p13.X * p43.X + p13.Y * p43.Y + p13.Z * p43.Z;
            Double d4321 = p43.X * p21.X + p43.Y * p21.Y + p43.Z * p21.Z;
            Double d1321 = p13.X * p21.X + p13.Y * p21.Y + p13.Z * p21.Z;
            Double d4343 = p43.X * p43.X + p43.Y * p43.Y + p43.Z * p43.Z;
            Double d2121 = p21.X * p21.X + p21.Y * p21.Y + p21.Z * p21.Z;
            Double denom = d2121 * d4343 - d4321 * d4321;
            Double numer = d1343 * d4321 - d1321 * d4343;

            //check if lines are parallel or coincidental
            if (Math.Abs(denom) < EPS)
            {
                // A near-zero denominator means the lines are parallel or coincident, with no
                // single closest pair.
                return false;
            }

            //calculate mu values (offsets from line 1 to line 2)
            Double mua = numer / denom;
            // The mu values are line parameters and are not clamped to 0..1, so the points may lie
            // beyond the given endpoints.
            Double mub = (d1343 + d4321 * (mua)) / d4343;

            //calculate the closest points
            closestPt1.X = p1.X + mua * p21.X;
            closestPt1.Y = p1.Y + mua * p21.Y;
            closestPt1.Z = p1.Z + mua * p21.Z;

            closestPt2.X = q1.X + mub * p43.X;
            closestPt2.Y = q1.Y + mub * p43.Y;
            closestPt2.Z = q1.Z + mub * p43.Z;

            //return the midpoint
            midPointIntersection = (closestPt1 + closestPt2) / 2;

            return true;

        }

        public static double DistancePoint2Line(double x, double y, double ux, double uy, double vx, double vy)
        {
            // u is not clamped, so this measures to the infinite line through u and v. The
            // division is by zero when u equals v.
            double u = ((x - ux) * (vx - ux) + (y - uy) * (vy - uy)) / ((Math.Pow(vx - ux, 2) + Math.Pow(vy - uy, 2)));
            double cx = ux + u * (vx - ux);
            double cy = uy + u * (vy - uy);
            return Math.Sqrt(Math.Pow(cx - x, 2) + Math.Pow(cy - y, 2));
        }

        public static double RadianToDegree(double angle)
        {
            return angle * (180.0 / Math.PI);
        }

        /// <summary>
        /// Shoelace-style sum of (x2-x1)(y2+y1). A non-negative sum reports clockwise in a y-up
        /// system, and zero area also counts as clockwise.
        /// </summary>
        public static bool Polygon2DWindingIsCW(Polyline aline)
        {
            double sum = 0;
            if (aline.Closed)
            {
                // The closing edge from the last vertex back to the first is not added, so the
                // vertex list is expected to repeat the first point at the end.
                for (int i = 0; i < aline.Vertices.Length - 1; i++)
                {
                    sum = sum + (aline.Vertices[i + 1].X - aline.Vertices[i].X) * (aline.Vertices[i + 1].Y + aline.Vertices[i].Y);
                }

                if (sum < 0)
                { return false; }
                else
                { return true; }
            }

            // Open polylines have no winding, so they are rejected.
            throw new ArgumentException("Line must be closed");
        }
        
        #region Fractions

        public static Fraction RealToFraction(double value, double error)
        {
            // Error is relative: 0.01 allows 1% of the value.
            if (error <= 0.0 || error >= 1.0)
            {
                throw new ArgumentOutOfRangeException("error", "Must be between 0 and 1 (exclusive).");
            }
            int sign = Math.Sign(value);

            if (sign == -1)
            {
                value = Math.Abs(value);
            }

            // Consider the upper "error" percent of the value as well.
            if (sign != 0)
            {
                // For example, value 2.5 with error 0.01 gives an absolute tolerance of 0.025.
                error *= value;
            }

            int wholeNum = (int)Math.Floor(value);
            value -= wholeNum; // the fractional remainder

            // Shortcuts.
            if (value < error)
            {
                // The fractional part is within tolerance of 0, so the result is the whole number
                // over 1.
                return new Fraction(sign * wholeNum, 1);
            }
            if ((1 - error) < value)
            {
                // The fractional part is within tolerance of 1, so the result rounds up to the
                // next whole number.
                return new Fraction(sign * (wholeNum + 1), 1);
            }

            // Establish left and right edges of interval
            int num = 0, den = 1;
            int left_num = 0, left_den = 1;
            int right_num = 1, right_den = 1;
            int middle_num, middle_den;

            // The mediant will eventually become close enough to the value.
            while (true)
            {
                middle_num = left_num + right_num;
                middle_den = left_den + right_den;

                // Compared by cross-multiplication to avoid dividing. The mediant is above the
                // upper bound.
                if (middle_den * (value + error) < middle_num)
                {
                    right_num = middle_num;
                    right_den = middle_den;
                }
                else if (middle_num < (value - error) * middle_den)
                {
                    left_num = middle_num;
                    left_den = middle_den;
                }
                else
                {
                    break;
                }
            }

            // The whole part is folded back in, and the sign is restored. For example, 2 and 1/3
            // gives 7/3.
            return new Fraction((wholeNum * middle_den + middle_num) * sign, middle_den);
        }
        #endregion

        #region Splines

        public static bool SplinesIntersect(Spline one, Spline two, int segments)
        {
            // Only splines whose CombinedKnotsCps has exactly 4 entries are tested; any other
            // spline returns false.
            if (one.CombinedKnotsCps.Length == 4 && two.CombinedKnotsCps.Length == 4)
            {
                // The splines are sampled into straight pieces. i starts at 1 and stops before
                // segments-2, so pieces near both ends of each spline are never tested.
                for (int i = 1; i < (segments - 2); i++)
                {
                    Vector3 p1 = one.SplineLineAtTime((double)i / segments);
                    Vector3 p2 = one.SplineLineAtTime((double)(i + 1) / segments);

                    for (int j = 1; j < (segments - 2); j++)
                    {
                        Vector3 q1 = two.SplineLineAtTime((double)j / segments);
                        Vector3 q2 = two.SplineLineAtTime((double)(j + 1) / segments);

                        // Check parameters of the two spline segments for intersection.
                        if (doSegmentsIntersect(p1,p2,q1,q2))
                        {
                            return true;
                        }
                    }
                }
            }

            return false;
        }

        // Given three collinear points p, q, r, the function checks if 
        // point q lies on line segment 'pr' 
        private static Boolean onSegment(Vector3 p, Vector3 q, Vector3 r)
        {
            // Only X and Y are checked; this test is 2D and ignores Z.
            if (q.X <= Math.Max(p.X, r.X) && q.X >= Math.Min(p.X, r.X) &&
                q.Y <= Math.Max(p.Y, r.Y) && q.Y >= Math.Min(p.Y, r.Y))
            {
                return true;
            }
            return false;
        }

        // To find orientation of ordered triplet (p, q, r). 
        // The function returns following values 
        // 0 --> p, q and r are collinear 
        // 1 --> Clockwise 
        // 2 --> Counterclockwise 
        private static int orientation(Vector3 p, Vector3 q, Vector3 r)
        {
            // The sign of the 2D cross product. An exact 0 comparison means nearly collinear
            // points count as turning.
            double val = (q.Y - p.Y) * (r.X - q.X) -
                    (q.X - p.X) * (r.Y - q.Y);

            if (val == 0)
            {
                return 0; // collinear 
            }

            return (val > 0) ? 1 : 2; // clock or counterclock wise 
        }

        // The main function that returns true if line segment 'p1q1' 
        // and 'p2q2' intersect. 
        public static bool doSegmentsIntersect(Vector3 p1, Vector3 q1, Vector3 p2, Vector3 q2)
        {
            // Find the four orientations needed for general and 
            // special cases 
            int o1 = orientation(p1, q1, p2);
            int o2 = orientation(p1, q1, q2);
            int o3 = orientation(p2, q2, p1);
            int o4 = orientation(p2, q2, q1);

            // General case 
            if (o1 != o2 && o3 != o4)
            {
                return true;
            }
            // Special Cases 
            // p1, q1 and p2 are collinear and p2 lies on segment p1q1 
            if (o1 == 0 && onSegment(p1, p2, q1))
            {
                return true;
            }

            // p1, q1 and q2 are collinear and q2 lies on segment p1q1 
            if (o2 == 0 && onSegment(p1, q2, q1))
            {
                return true;
            }

            // p2, q2 and p1 are collinear and p1 lies on segment p2q2 
            if (o3 == 0 && onSegment(p2, p1, q2))
            {
                return true;
            }

            // p2, q2 and q1 are collinear and q1 lies on segment p2q2 
            if (o4 == 0 && onSegment(p2, q1, q2))
            {
                return true;
            }

            return false;
        }
        #endregion
    }
}
