/*
 * Clips solids' faces against a set of planes in parallel. Each face is cut by every plane in
 * turn, the surviving pieces become the faces of a metadata copy of the solid, and the face flags
 * decide the solid's status. A vertex is kept when its signed distance n·p + D exceeds 1e-5.
 * Clipping one polygon builds a vertex list with crossing points inserted, pairs those crossings
 * along the cut line, then walks the list to emit one or more closed pieces. Near-duplicate points
 * are then removed.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace Eng_KDop
{
    public static class Sectioning
    {
        /// <summary>
        /// Solids run on several threads, so results go into a ConcurrentBag, whose order need not
        /// match solidInput.
        /// </summary>
        public static void PerformSectioning(List<SolidStruct> solidInput, List<Plane> planeInput, ConcurrentBag<SolidStruct> clippedOutput)
        {
            Parallel.ForEach(solidInput, solid =>
            {
                // The copy starts with empty faces, which the next line fills.
                SolidStruct clippedSolid = new SolidStruct(solid);

                clippedSolid.faces = solid.faces.SelectMany(poly => ClipPolygonsByPlanes(poly, planeInput)).ToList();

                if (clippedSolid.faces.Count() == 0)
                {
                    if (solid.faces.Count() == 0)
                    {
                        clippedSolid.statusFlag = StatusField.Section_NoChange;
                    }
                    else
                    {
                        clippedSolid.statusFlag = StatusField.Section_Discarded;
                    }
                }

                // All faces Discarded empties the face list and discards the solid; any Discarded
                // or Clipped face makes it Clipped; otherwise NoChange. Cut pieces carry
                // Section_Clipped, while faces wholly inside keep their incoming flag.
                if (clippedSolid.faces.All(f => f.statusFlag == StatusField.Section_Discarded))
                {
                    clippedSolid.statusFlag = StatusField.Section_Discarded;
                    clippedSolid.faces.Clear();
                }
                else if (clippedSolid.faces.Count(f => f.statusFlag == StatusField.Section_Discarded) > 0)
                {
                    clippedSolid.statusFlag = StatusField.Section_Clipped;
                }
                else if (clippedSolid.faces.Count(f => f.statusFlag == StatusField.Section_Clipped) > 0)
                {
                    clippedSolid.statusFlag = StatusField.Section_Clipped;
                }
                else
                {
                    clippedSolid.statusFlag = StatusField.Section_NoChange;
                }

                clippedOutput.Add(clippedSolid);
            });
        }

        /// <summary>
        /// Each plane clips the output of the previous one; once nothing remains, later planes
        /// cannot add pieces, so the loop stops.
        /// </summary>
        private static List<Polygon> ClipPolygonsByPlanes(Polygon polygon, List<Plane> planesList)
        {
            List<Polygon> currentPolygons = new List<Polygon> { polygon };

            foreach (Plane plane in planesList)
            {
                currentPolygons = ClipPolygonsByPlane(currentPolygons, plane);

                if (currentPolygons.Count() == 0)
                {
                    break;
                }
            }

            return currentPolygons;
        }

        /// <summary>
        /// Each polygon is clipped on its own and all pieces are concatenated; one polygon may
        /// yield zero, one or several.
        /// </summary>
        public static List<Polygon> ClipPolygonsByPlane(List<Polygon> polygonList, Plane plane)
        {
            List<Polygon> resultPolygons = new List<Polygon>();

            List<Vector> intersectionVector = new List<Vector>();
            foreach (Polygon polygon in polygonList)
            {
                resultPolygons.AddRange(ClipPolygonByPlane(polygon, plane, ref intersectionVector));
            }

            return resultPolygons;
        }

        private static List<Polygon> ClipPolygonByPlane(Polygon polygon, Plane plane, ref List<Vector> intersectionVector)
        {
            double epsilon = 0.00001;

            List<Polygon> result = new List<Polygon>();

            int vertexCount = polygon.vertexArray.Length;

            ClipXYZ[] distances = new ClipXYZ[vertexCount];
            bool allInside = true;
            bool allOutside = true;

            for (int i = 0; i < vertexCount; i++)
            {
                var d = new ClipXYZ(polygon.vertexArray[i]);
                // Only points more than epsilon on the positive side are inside, so a vertex lying
                // on the plane counts as outside.
                d.distanceFromPlane = d.X * plane.Normal.X + d.Y * plane.Normal.Y + d.Z * plane.Normal.Z + plane.D;

                if (d.distanceFromPlane > epsilon)
                {
                    d.inside = true;
                }
                else
                {
                    d.inside = false;
                }

                distances[i] = d;

                allInside &= d.inside;
                allOutside &= !d.inside;
            }

            // All outside yields no pieces; all inside returns the same polygon instance with its
            // flag untouched.
            if (allOutside)
            {
                return result;
            }

            if (allInside)
            {
                result.Add(polygon);
                return result;
            }

            List<ClipXYZ> outVertexArraySet = new List<ClipXYZ>();
            List<ClipXYZ> edgeLinks = new List<ClipXYZ>();

            // One pass over edges a→b, wrapping with %, keeps inside vertices and inserts a
            // crossing point after a whenever a and b lie on different sides.
            for (int i = 0; i < vertexCount; i++)
            {
                ClipXYZ a = distances[i];
                ClipXYZ b = distances[(i + 1) % vertexCount];

                if (a.inside)
                {
                    outVertexArraySet.Add(a);
                }
                if (a.inside != b.inside)
                {
                    double c = b.distanceFromPlane;
                    // r = b - t(a - b) is where the distance interpolates to zero. Example: a_d =
                    // 2, b_d = -1 gives t = -1/3, so r lies one third of the way from b to a.
                    double t = c / (a.distanceFromPlane - c);
                    ClipXYZ r = new ClipXYZ(b.X - t * (a.X - b.X), b.Y - t * (a.Y - b.Y), b.Z - t * (a.Z - b.Z));
                    r.isIntersectingEdge = true;
                    r.inside = true;
                    // Stores r's own position in outVertexArraySet so the linking step can address
                    // it.
                    r.originalIndex = outVertexArraySet.Count();
                    outVertexArraySet.Add(r);
                    edgeLinks.Add(r);
                }
            }

            // With two crossings the cut line enters and leaves once, so they are linked to each
            // other.
            if (edgeLinks.Count == 2)
            {
                int e1 = edgeLinks[0].originalIndex;
                int e2 = edgeLinks[1].originalIndex;
                outVertexArraySet[e1].linkIndex = e2;
                outVertexArraySet[e2].linkIndex = e1;
            }
            else if (edgeLinks.Count >= 4)
            {
                // With four or more crossings, as when a concave face is cut several times,
                // crossings are ordered by signed distance from the first crossing along the
                // vector to the last one. Consecutive pairs (0,1), (2,3) and so on then bound the
                // parts of the cut line inside the face, and each pair is linked both ways.
                XYZ firstVertex = edgeLinks[edgeLinks.Count - 1] - edgeLinks[0];

                foreach (ClipXYZ cv in edgeLinks)
                {
                    double distFromFirst = ((edgeLinks[0] - cv).DotProduct(firstVertex) > 0 ? 1 : -1) * cv.DistanceTo(edgeLinks[0]);
                    cv.distanceFromPoint = distFromFirst;
                }

                List<ClipXYZ> sortedCVs = edgeLinks.OrderBy(v => v.distanceFromPoint).ToList();

                for (int i = 0; i < sortedCVs.Count(); i += 2)
                {
                    int l1 = sortedCVs[i].originalIndex;
                    int l2 = sortedCVs[i + 1].originalIndex;
                    outVertexArraySet[l1].linkIndex = l2;
                    outVertexArraySet[l2].linkIndex = l1;
                }
            }

            // Each pass traces one closed piece, starting at the first unvisited vertex.
            while (outVertexArraySet.Count(v => !v.visited && v.inside) > 0)
            {
                List<ClipXYZ> validVertices = new List<ClipXYZ>();

                int currentIndex = outVertexArraySet.FindIndex(v => !v.visited && v.inside);
                ClipXYZ firstVertex = outVertexArraySet[currentIndex];

                do
                {
                    outVertexArraySet[currentIndex].visited = true;

                    if (outVertexArraySet[currentIndex].inside)
                    {
                        validVertices.Add(outVertexArraySet[currentIndex]);

                        if (outVertexArraySet[currentIndex].linkIndex != -1)
                        {
                            // If the next entry is also a crossing, following the list would run
                            // outside the face, so the walk jumps across the cut to the linked
                            // crossing. Example: square A,B inside and C,D outside gives A,B,X1,X2
                            // with X1↔X2; the walk adds A, B, X1, jumps to X2, wraps to A and
                            // closes.
                            int nextIndex = (currentIndex + 1) % outVertexArraySet.Count();

                            if (outVertexArraySet[nextIndex].isIntersectingEdge)
                            {
                                currentIndex = outVertexArraySet[currentIndex].linkIndex;

                                if (outVertexArraySet[currentIndex].DistanceTo(firstVertex) <= epsilon)
                                {
                                    break;
                                }
                                else if (!outVertexArraySet[currentIndex].visited)
                                {
                                    outVertexArraySet[currentIndex].visited = true;
                                    validVertices.Add(outVertexArraySet[currentIndex]);
                                }
                            }
                        }
                    }

                    // The walk ends on returning to the first vertex, or once more vertices were
                    // gathered than the list holds, which bounds it.
                    currentIndex = (1 + currentIndex) % outVertexArraySet.Count;
                }
                while (firstVertex.DistanceTo(outVertexArraySet[currentIndex]) > epsilon && validVertices.Count <= outVertexArraySet.Count);

                // Pieces under three vertices are dropped.
                if (validVertices.Count() >= 3)
                {
                    Polygon resultPolygon = new Polygon(polygon, ReturnValidVertices(validVertices).ToArray());
                    resultPolygon.statusFlag = StatusField.Section_Clipped;
                    result.Add(resultPolygon);
                }
            }

            return result;
        }

        /// <summary>
        /// Drops a crossing point lying within tolerance of a neighbouring original vertex and
        /// keeps the original. If i is the crossing, i is skipped; if i+1 is, i is kept and i+1
        /// skipped. Under three results fall back to the unfiltered list, whose elements are still
        /// ClipXYZ objects.
        /// </summary>
        private static List<XYZ> ReturnValidVertices(List<ClipXYZ> vertices, double tolerance = 0.001)
        {
            List<XYZ> clipVertices = new List<XYZ>();
            for (int i = 0; i < vertices.Count(); i++)
            {
                int j = (i + 1 + vertices.Count()) % vertices.Count();
                if (vertices[i].DistanceTo(vertices[j]) < tolerance 
                    && vertices[i].isIntersectingEdge 
                    && !vertices[j].isIntersectingEdge)
                {
                    continue;
                }
                else if (vertices[i].DistanceTo(vertices[j]) < tolerance 
                    && vertices[j].isIntersectingEdge 
                    && !vertices[i].isIntersectingEdge)
                {
                    clipVertices.Add(vertices[i]);
                    i++;
                    continue;
                }

                clipVertices.Add(vertices[i]);
            }

            if (clipVertices.Count() < 3)
            {
                clipVertices = vertices.Cast<XYZ>().ToList();
            }

            return clipVertices;
        }
    }
}
