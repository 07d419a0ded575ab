/*
 * Prepares 3D polylines for the integer, 2D-only ClipperLib and maps the results back. Before
 * clipping, the caller checks that all paths lie in one plane, then translates, scales and rotates
 * them so that plane sits perpendicular to Z. Each of these three steps rewrites Path.polyline in
 * place and returns the matrix it applied, so the inverse matrices can undo the steps afterwards.
 * ResolvePolyNode flattens the clip result tree into 2D rings, and TransformTo3D lifts those rings
 * back at the stored Z. The point-in-hole functions use the same normal and rotation to test
 * points against polygons in a 2D frame.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ClipperLib;
using DisplayMath;

namespace ClipperLibrary
{
    /// <summary>
    /// Helper functions for Clipper
    /// </summary>
    public static class ClipperHelper
    {
        #region Preparation
        /// <summary>
        /// Finds the largest absolute coordinate over all vertices and all three axes, turns it
        /// into a power-of-ten scale, applies that scale to every path and returns the scale matrix
        /// so the caller can invert it after clipping.
        /// </summary>
        public static void TransformToIntScale(List<Path> pathList, out Matrix4 transformToIntScale)
        {
            var vertices = (from path in pathList
                            from pt in path.polyline
                            select pt).ToList();
            // The bounds start at the extreme float values so the first vertex replaces both of
            // them; with no vertices at all, the bounds keep these starting values.
            var min = new Vector3(Single.MaxValue, Single.MaxValue, Single.MaxValue);
            var max = new Vector3(Single.MinValue, Single.MinValue, Single.MinValue);
            foreach (Vector3 vertex in vertices)
            {
                if (vertex.X > max.X)
                {
                    max.X = vertex.X;
                }

                if (vertex.Y > max.Y)
                {
                    max.Y = vertex.Y;
                }

                if (vertex.Z > max.Z)
                {
                    max.Z = vertex.Z;
                }

                if (vertex.X < min.X)
                {
                    min.X = vertex.X;
                }

                if (vertex.Y < min.Y)
                {
                    min.Y = vertex.Y;
                }

                if (vertex.Z < min.Z)
                {
                    min.Z = vertex.Z;
                }
            }

            // Only magnitude matters here, not the signed range: an axis spanning -50 to 10
            // contributes 50.
            double maxX = Math.Max(Math.Abs(min.X), Math.Abs(max.X));
            double maxY = Math.Max(Math.Abs(min.Y), Math.Abs(max.Y));
            double maxZ = Math.Max(Math.Abs(min.Z), Math.Abs(max.Z));
            double maxAll = Math.Max(Math.Max(maxX, maxY), maxZ);

            // This ratio would bring the largest magnitude up to exactly 4.6e18; for maxAll = 100
            // it is 4.6e16.
            double scale = 4.6e18 / maxAll;

            double intScale = Math.Floor(scale);
            // Counts the digits of the integer part: floor(4.6e16) has a log10 of about 16.66, so
            // len is 17; a scale below 1 gives 0.
            int len = intScale >= 1 ? (int)Math.Floor(Math.Log10(intScale)) + 1 : 0;

            // The scale is rounded down to a power of ten: 10^(17-1) = 1e16 for maxAll = 100, so
            // scaled magnitudes stay at or under 4.6e18. Scales from 0.001 up to 1 fall into the
            // fixed steps 0.1, 0.01 and 0.001, and any smaller scale also gets 0.001.
            double finalScale = 1;
            if (scale < 0.01)
            {
                finalScale = 0.001;
            }
            else if (scale < 0.1)
            {
                finalScale = 0.01;
            }
            else if (scale < 1)
            {
                finalScale = 0.1;
            }
            else if (len > 0)
            {
                finalScale = Math.Pow(10, len - 1);
            }

            transformToIntScale = Matrix4.Scale(finalScale);
            TransformPaths(ref pathList, transformToIntScale);
        }

        /// <summary>
        /// Computes the per-axis bounding box of all vertices and translates every path by the
        /// negated box size, max - min; the translation is returned so it can be inverted later.
        /// </summary>
        public static void TransformToCenter(List<Path> pathList, out Matrix4 transformToCenter)
        {
            var vertices = (from path in pathList
                            from pt in path.polyline
                            select pt).ToList();
            var min = new Vector3(Single.MaxValue, Single.MaxValue, Single.MaxValue);
            var max = new Vector3(Single.MinValue, Single.MinValue, Single.MinValue);
            foreach (Vector3 vertex in vertices)
            {
                if (vertex.X > max.X)
                {
                    max.X = vertex.X;
                }

                if (vertex.Y > max.Y)
                {
                    max.Y = vertex.Y;
                }

                if (vertex.Z > max.Z)
                {
                    max.Z = vertex.Z;
                }

                if (vertex.X < min.X)
                {
                    min.X = vertex.X;
                }

                if (vertex.Y < min.Y)
                {
                    min.Y = vertex.Y;
                }

                if (vertex.Z < min.Z)
                {
                    min.Z = vertex.Z;
                }
            }

            var extent = max - min;
            // Example: vertices spanning x = 10 to 30 give an extent of 20 in X, so every point
            // moves by -20 along X.
            transformToCenter = Matrix4.CreateTranslation(-extent);
            TransformPaths(ref pathList, transformToCenter);
        }

        /// <summary>
        /// Rotates all paths by a rotation built from the first closed path's normal, and reports
        /// one Z value for the flattened plane. First throws InvalidOperationException when no path
        /// is closed.
        /// </summary>
        public static void TransformTo2D(List<Path> paths, out Matrix4 transformTo2D, out double Z)
        {
            transformTo2D = Matrix4.Identity;
            Z = 0;

            // Find Transform
            var firstPath = paths.First(path => path.Closed).polyline;
            // Newell normal of that one path; every path is rotated by the transform derived from
            // it, so other paths end up flat only if they share its plane.
            var normal = FindNormal(firstPath);
            {
                transformTo2D = FindTransform(normal);
                TransformPaths(ref paths, transformTo2D);

                // Z is taken from the first vertex of the first path in the list after rotation,
                // whether or not that path is closed; Clipper drops Z, so this single value is
                // what TransformTo3D restores.
                Path closedPath = paths.FirstOrDefault();
                if (closedPath != null && closedPath.polyline.Count() > 0)
                {
                    // Move all Z values to a single float.
                    Z = closedPath.polyline.GroupBy(pt => pt.Z).First().Key;

                }
            }
        }

        /// <summary>
        /// Flattens a clip result node and its descendants depth-first into a list of 2D rings: the
        /// node's own contour comes first, then each child's subtree in order. Outer rings and
        /// holes end up in one flat list, with nothing marking which is which.
        /// </summary>
        public static List<List<Vector2>> ResolvePolyNode(ClipperLib.PolyNode node)
        {
            var result = new List<List<Vector2>>();
            // Long coordinates become doubles through the IntPoint wrapper. A node with an empty
            // contour, such as a tree root, adds no ring, but its children are still visited.
            var contour = (from intPoint in node.Contour select new IntPoint(intPoint).PointToVector2()).ToList();
            if (contour.Count() > 0)
            {
                // A closed contour gets its first point appended, so a 4-point square comes back
                // as 5 points with the last equal to the first; open paths are left unchanged.
                if (!node.IsOpen)
                {
                    contour.Add(contour.First());
                }
                result.Add(contour);
            }

            foreach (ClipperLib.PolyNode subNode in node.Childs)
            {
                result.AddRange(ResolvePolyNode(subNode));
            }

            return result;
        }
        #endregion

        #region Helper Functions
        /// <summary>
        /// Compares each component separately with a strict less-than; there is no combined
        /// distance, so points that pass can differ overall by almost tolerance times the square
        /// root of 3.
        /// </summary>
        public static bool V3EqualTol(Vector3 lhs, Vector3 rhs, double tolerance = 1.0E-10)
        {
            return Math.Abs(lhs.X - rhs.X) < tolerance && Math.Abs(lhs.Y - rhs.Y) < tolerance && Math.Abs(lhs.Z - rhs.Z) < tolerance;
        }
        /// <summary>
        /// Newell's method: summing over every edge, including the wrap from the last vertex to the
        /// first, gives a vector along the polygon normal whose sign follows the winding order.
        /// Example: the counter-clockwise square (0,0), (1,0), (1,1), (0,1) at z = 0 sums normZ to
        /// 2, which normalizes to (0,0,1).
        /// </summary>
        public static Vector3 FindNormal(List<Vector3> vertices)
        {
            double normX = 0;
            double normY = 0;
            double normZ = 0;

            int lenVert = vertices.Count();
            for (int i = 0; i < lenVert; ++i)
            {
                normX = normX + (vertices[i].Z + vertices[(1 + i) % lenVert].Z) * (vertices[i].Y - vertices[(1 + i) % lenVert].Y);
                normY = normY + (vertices[i].X + vertices[(1 + i) % lenVert].X) * (vertices[i].Z - vertices[(1 + i) % lenVert].Z);
                normZ = normZ + (vertices[i].Y + vertices[(1 + i) % lenVert].Y) * (vertices[i].X - vertices[(1 + i) % lenVert].X);
            }

            var retVect = new Vector3(normX, normY, normZ);
            retVect.Normalize();
            return retVect;
        }

        /// <summary>
        /// Returns true when every pair of paths with at least three vertices has parallel normals
        /// and start points that lie in the first path's plane, each within 0.001. With zero or one
        /// such path the check passes trivially, and shorter paths never take part.
        /// </summary>
        public static bool VerifyPlanarity(List<Path> pathList)
        {
            var listOfNormals = new List<Vector3>();
            var listOfPoints = new List<Vector3>();

            // need to use this because if polyline is made of multiple segments only the startpt is used so a polyline is either 3(CCW) or more(CW) options
            foreach (Path path in pathList)
            {
                if (path.polyline.Count() >= 3)
                {
                    var normal = FindNormal(path.polyline);
                    listOfNormals.Add(normal);
                    listOfPoints.Add(path.polyline.First());
                }
            }

            for (int i = 0; i < listOfNormals.Count(); i++)
            {
                for (int j = i + 1; j < listOfNormals.Count(); j++)
                {
                    // Opposite normals are accepted, so rings wound in either direction on the
                    // same plane still pass.
                    if (!V3EqualTol(listOfNormals[i], listOfNormals[j], 0.001) && !V3EqualTol(listOfNormals[i], -listOfNormals[j], 0.001))
                    {
                        return (false);
                    }

                    // Coincident start points are skipped, because their offset has no direction
                    // to normalize.
                    if (!V3EqualTol(listOfPoints[i], listOfPoints[j]))
                    {
                        var offset = listOfPoints[j] - listOfPoints[i];
                        offset.Normalize();
                        // A nonzero dot product between the unit offset and the normal means the
                        // second start point is off the first plane; squares starting at (0,0,0)
                        // and (0,0,1) in z-planes give a dot product of 1 here.
                        if (Math.Abs(Vector3.Dot(listOfNormals[i], offset)) > 0.001)
                        {
                            return (false);
                        }
                    }
                }
            }
            return (true);
        }
        #endregion

        #region Transformations
        /// <summary>
        /// Builds an axis-angle rotation from the given unit normal and +Z. A normal within 1e-10
        /// of +Z or -Z gets the identity matrix instead.
        /// </summary>
        public static Matrix4 FindTransform(Vector3 normal)
        {
            // don't need to transform if already in 2D, just transform if transformTo2D is identity :)
            if (V3EqualTol(normal, Vector3.UnitZ) || V3EqualTol(normal, -Vector3.UnitZ))
            {
                return Matrix4.Identity;
            }

            // The axis is normal × Z and the angle is acos(normal · Z); for the normal (1,0,0)
            // this gives axis (0,-1,0) and angle π/2.
            var modelRotAxis = Vector3.Cross(normal, Vector3.UnitZ);
            var modelRotRad = Math.Acos(Vector3.Dot(normal, Vector3.UnitZ));
            modelRotAxis.Normalize();
            Matrix4 transformTo2D;
            Matrix4.CreateFromAxisAngle(modelRotAxis, modelRotRad, out transformTo2D);

            // Any NaN entry, for example from acos of a dot product just past ±1, makes the method
            // fall back to the identity matrix.
            if (double.IsNaN(transformTo2D.M11) || double.IsNaN(transformTo2D.M12) || double.IsNaN(transformTo2D.M13) || double.IsNaN(transformTo2D.M14) ||
                double.IsNaN(transformTo2D.M21) || double.IsNaN(transformTo2D.M22) || double.IsNaN(transformTo2D.M23) || double.IsNaN(transformTo2D.M24) ||
                double.IsNaN(transformTo2D.M31) || double.IsNaN(transformTo2D.M32) || double.IsNaN(transformTo2D.M33) || double.IsNaN(transformTo2D.M34) ||
                double.IsNaN(transformTo2D.M41) || double.IsNaN(transformTo2D.M42) || double.IsNaN(transformTo2D.M43) || double.IsNaN(transformTo2D.M44))
            {
                return Matrix4.Identity;
            }

            return transformTo2D;

        }

        /// <summary>
        /// Builds new lists of transformed points and leaves the input contours untouched.
        /// </summary>
        public static List<List<Vector3>> Transform3D(List<List<Vector3>> contours, Matrix4 transformMatrix)
        {
            var solution = new List<List<Vector3>>();
            foreach (var contour in contours)
            {
                var contour2 = (from pt in contour select Vector3.TransformPosition(pt, transformMatrix)).ToList();
                solution.Add(contour2);
            }

            return solution;
        }

        /// <summary>
        /// Replaces each Path's polyline with a newly built transformed list. The Path objects are
        /// shared with the caller's list, so the caller sees the change.
        /// </summary>
        public static void TransformPaths(ref List<Path> paths, Matrix4 transformMatrix)
        {
            for (int i = 0; i < paths.Count(); i++)
            {
                paths[i].polyline = (from pt in paths[i].polyline
                                     select Vector3.TransformPosition(pt, transformMatrix)).ToList();
            }
        }

        /// <summary>
        /// Rotates every contour by the transform found from the first contour's normal and drops
        /// Z. An empty input returns an empty list, the identity transform and Z = 0.
        /// </summary>
        public static List<List<Vector2>> TranslateTo2D(List<List<Vector3>> contours, out double Z, out Matrix4 transformTo2D)
        {
            Z = 0;
            transformTo2D = Matrix4.Identity;
            List<List<Vector2>> result2D = new List<List<Vector2>>();

            if (contours.Count() == 0)
            {
                return result2D;
            }

            var normal = FindNormal(contours.First());

            {
                var transform = FindTransform(normal);
                transformTo2D = transform;

                // Z is reassigned on each pass, so the value returned is the rotated Z of the last
                // contour's first vertex.
                foreach (var contour in contours)
                {
                    // This query is lazy, so its transforms run once to build the 2D list and
                    // again for the Z lookup.
                    var contour2 = from pt in contour select Vector3.TransformPosition(pt, transform);

                    List<Vector2> result2D_contour = (from pt in contour2 select new Vector2(pt.X, pt.Y)).ToList();

                    // Move all Z values to a single float.
                    Z = contour2.GroupBy(pt => pt.Z).First().Key;

                    result2D.Add(result2D_contour);
                }
            }

            return result2D;
        }

        /// <summary>
        /// TransformTo3D move 2d list back to 3d
        /// </summary>
        /// <param name="vector2DSolution"></param>
        /// <param name="transformTo3D"></param>
        /// <param name="z"></param>
        /// <returns></returns>
        public static List<List<Vector3>> TransformTo3D(List<List<Vector2>> vector2DSolution, Matrix4 transformTo3D, double z)
        {
            // Lifts each 2D ring independently. Passing the inverse of the flattening matrix, as
            // Clipper.Execute does, maps the rings back toward the original plane.
            return (from vector2DList in vector2DSolution
                    select TranslateTo3D(vector2DList, transformTo3D, z)).ToList();
        }

        /// <summary>
        /// Translate a 2D list of vertices (from Clipper) into the 3D plane
        /// </summary>
        /// <param name="result2D"></param>
        /// <param name="transformTo3D"></param>
        /// <param name="Z"></param>
        /// <returns></returns>
        public static List<Vector3> TranslateTo3D(List<Vector2> result2D, Matrix4 transformTo3D, double Z)
        {
            var result3D = new List<Vector3>();

            for (int i = 0; i < result2D.Count; ++i)
            {
                Vector2 pt = result2D[i];
                // Every point gets the same Z before the transform, which lands on the flattened
                // plane only when Z came from the matching forward rotation.
                Vector3 pt3D = Vector3.TransformPosition(new Vector3(pt.X, pt.Y, Z), transformTo3D);
                result3D.Add(pt3D);
            }
            return result3D;
        }
        #endregion

        #region Point In Hole detection Functions
        /// <summary>
        /// Flattens the holes using the first hole's normal and applies the same rotation to the
        /// triangle, so both are compared in one 2D frame.
        /// </summary>
        public static bool TriangleIsInsideHoles3D(List<Vector3> vector3Tri, List<List<Vector3>> holeContour)
        {
            double Z;
            Matrix4 transformTo2D;
            var result2D = TranslateTo2D(holeContour, out Z, out transformTo2D);

            return TriangleIsInsideHoles2D(
                (from pt3 in vector3Tri
                 let transform3 = Vector3.TransformPosition(pt3, transformTo2D)
                 select new Vector2(transform3.X, transform3.Y)).ToList(),
                result2D);
        }

        public static bool TriangleIsInsideHoles2D(List<Vector2> vector2Tri, List<List<Vector2>> holeContour)
        {
            // Only the vertex average is tested, which for a triangle is its centroid, so a
            // triangle straddling a hole edge counts by where its centroid falls. An empty hole
            // list returns false.
            Vector2 pointInSpace = GetCenter2D(vector2Tri);

            foreach (List<Vector2> hole in holeContour)
            {
                if (PointIsInside2D(pointInSpace, hole))
                {
                    return (true);
                }
            }
            return (false);
        }

        /// <summary>
        /// http://stackoverflow.com/questions/1119451/how-to-tell-if-a-line-intersects-a-polygon-in-c
        /// Determines if the given point is inside the polygon
        /// </summary>
        /// <param name="point">the given point</param>
        /// <param name="polygon">the vertices of polygon</param>
        /// <returns>true if the point is inside the polygon; otherwise, false</returns>
        public static bool PointIsInside2D(Vector2 point, List<Vector2> polygon)
        {
            // Even-odd crossing test: casts a ray from the point toward +X and toggles the result
            // for each edge it crosses, so an odd number of crossings means inside.
            int len = polygon.Count;
            int i = 0;
            bool result = false;

            double testX = point.X;
            double testY = point.Y;

            // Starting from the last vertex makes the first edge the closing edge, so the ring
            // need not repeat its first point; a repeated first point only adds a zero-length
            // edge, which never counts.
            Vector2 curr = polygon[len - 1];
            double polyX, polyY;
            polyX = curr.X;
            polyY = curr.Y;
            while (i < len)
            {
                double oldPolyX = polyX,
                        oldPolyY = polyY;
                curr = polygon[i++];
                polyX = curr.X;
                polyY = curr.Y;

                // An edge counts when its two ends lie on opposite sides of the point's Y and its
                // crossing X lies to the right of the point. The && skips the division for
                // horizontal edges, whose ends never straddle. Example: for the unit square and
                // the point (0.5, 0.5), only the edge at x = 1 counts, giving true.
                result ^= (polyY > testY) ^ (oldPolyY > testY)
                    && (testX - polyX < (testY - polyY) * (oldPolyX - polyX) / (oldPolyY - polyY));
            }
            return result;
        }

        /// <summary>
        /// Determines if the given point is inside the polygon
        /// </summary>
        /// <param name="point">the given point</param>
        /// <param name="polygon">the vertices of polygon</param>
        /// <returns>true if the point is inside the polygon; otherwise, false</returns>
        public static bool PointIsInside3D(Vector3 point, List<Vector3> polygon)
        {
            double Z;
            Matrix4 transformTo2D;
            // The rotation comes from the polygon's own normal. The point is rotated the same way
            // and its Z dropped, so a point off the plane is judged by its projection along the
            // rotated Z axis.
            var result2D = TranslateTo2D(new List<List<Vector3>>() { polygon }, out Z, out transformTo2D).First();

            var transformedPoint = Vector3.TransformPosition(point, transformTo2D);
            return PointIsInside2D(new Vector2(transformedPoint.X, transformedPoint.Y), result2D);
        }

        /// <summary>
        /// Returns the arithmetic mean of the vertices, not the area centroid; an empty list makes
        /// Average throw InvalidOperationException.
        /// </summary>
        public static Vector2 GetCenter2D(List<Vector2> polygon)
        {
            return new Vector2(polygon.Select(h => h.X).Average(), polygon.Select(h => h.Y).Average());
        }

        /// <summary>
        /// The same vertex mean, computed in 3D.
        /// </summary>
        public static Vector3 GetCenter3D(List<Vector3> polygon)
        {
            return new Vector3(polygon.Select(h => h.X).Average(), polygon.Select(h => h.Y).Average(), polygon.Select(h => h.Z).Average());
        }
        #endregion
    }
}
