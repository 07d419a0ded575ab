/*
 * Reads planes and solids from the binary file named by the first argument, clips every face of
 * every solid against all of those planes, and writes the result to SectionOutput.bin in the
 * input's directory. Main runs ReadBinaryFile, PerformSectioning and WriteBinaryFile in that
 * order. PerformSectioning works on solids in parallel and sends each face through
 * ClipPolygonsByPlanes, which applies the planes one after another through ClipPolygonsByPlane and
 * ClipPolygonByPlane. A face keeps the part where Normal·p + D > -1E-5; a cut piece is rebuilt by
 * walking its vertices and plane crossings, then tidied by ReturnValidVertices. Each solid's
 * status flag is derived from its faces' flags before discarded faces are dropped.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using System.IO;
using System.Windows.Media.Media3D;
using System.Collections.Concurrent;
using System.Linq;

namespace Eng_Section
{
    class Program
    {
        #region Main Function
        static void Main(string[] args)
        {
            // for reading test file
            if (args.Length == 0)
            {
                // With no argument nothing is read or written.
                return;
            }

            string filePath = args[0];
            string testDirectory = Path.GetDirectoryName(filePath);
            string outputFile = "SectionOutput.bin";
            // The output sits next to the input file, and FileMode.Create in WriteBinaryFile
            // overwrites an existing one.
            string outputFilePath = Path.Combine(testDirectory, outputFile);

            #region Access CLASSIFY's binary data file
            List<SolidStruct> solidList = new List<SolidStruct>();
            List<Plane> planeList = new List<Plane>();
            #endregion

            #region Modify this field to contain OUTPUT from your algorithm
            ConcurrentBag<SolidStruct> sectionOutput = new ConcurrentBag<SolidStruct>();
            #endregion

            // If the input path does not exist, Main ends without creating an output file.
            if (File.Exists(filePath))
            {
                ReadBinaryFile(filePath, solidList, planeList);
                PerformSectioning(solidList, planeList, sectionOutput);
                WriteBinaryFile(outputFilePath, sectionOutput);
            }
        }
        #endregion

        #region write test file
        private static void PerformSectioning(
            List<SolidStruct> solidInput, List<Plane> planeInput,
            ConcurrentBag<SolidStruct> clippedOutput
            )
        {
            // Each iteration builds its own SolidStruct and only adds to the shared ConcurrentBag,
            // whose enumeration order is not fixed, so solids can be written in any order and are
            // told apart by id. Wholly outside faces are modified in place by ClipPolygonByPlane;
            // each face read belongs to exactly one solid, so no two iterations touch the same
            // polygon.
            Parallel.ForEach(solidInput, new Action<SolidStruct>((solid) =>
            {
                SolidStruct resultStruct = new SolidStruct(solid);

                foreach(List<Polygon> faceCollection in solid.group_faces)
                {
                    List<Polygon> resultFaceCollection = new List<Polygon>();
                    foreach (Polygon face in faceCollection)
                    {
                        resultFaceCollection.AddRange(ClipPolygonsByPlanes(face, planeInput));
                    }

                    resultStruct.group_faces.Add(resultFaceCollection);
                }

                // The flag is chosen before discarded faces are removed, because afterwards they
                // can no longer be seen. All returns true on an empty sequence, so a solid with no
                // faces is marked Discarded. Faces inside every plane keep their read status of
                // NoChange, so a solid comes out Clipped when any face was cut or when some, but
                // not all, faces were discarded.
                if (resultStruct.group_faces.SelectMany(f => f).All(f => f.statusFlag == StatusField.Section_Discarded))
                {
                    resultStruct.statusFlag = StatusField.Section_Discarded;
                }
                else if (resultStruct.group_faces.SelectMany(f => f).All(f => f.statusFlag == StatusField.Section_NoChange))
                {
                    resultStruct.statusFlag = StatusField.Section_NoChange;
                }
                else
                {
                    resultStruct.statusFlag = StatusField.Section_Clipped;
                }
                
                for (int i =0; i < resultStruct.group_faces.Count(); i++)
                {
                    // The group lists themselves are kept, so a discarded solid is still written
                    // with its groups, each now empty.
                    resultStruct.group_faces[i].RemoveAll(face => face.statusFlag == StatusField.Section_Discarded);
                }

                clippedOutput.Add(resultStruct);
                
            }));
        }

        /// <summary>
        /// The pieces left by one plane are the input to the next. A wholly outside face stays in
        /// the list as a Discarded polygon with no vertices, and on later planes its empty ring
        /// makes the all-outside test true again, so the loop only stops early when a plane leaves
        /// no polygons at all.
        /// </summary>
        private static List<Polygon> ClipPolygonsByPlanes(Polygon polygon, List<Plane> planesList)
        {
            List<Polygon> resultPolygons = new List<Polygon> { polygon }; // Start with the original polygon
            foreach (Plane plane in planesList)
            {

                resultPolygons = ClipPolygonsByPlane(resultPolygons, plane);
                if (resultPolygons.Count() == 0)
                {
                    break;
                }
            }
            return resultPolygons;
        }

        /// <summary>
        /// One input polygon can give none, one or several output polygons, and the pieces from
        /// every polygon are concatenated in input order.
        /// </summary>
        public static List<Polygon> ClipPolygonsByPlane(List<Polygon> polygonList, Plane plane)
        {
            List<Polygon> result = new List<Polygon>();
            List<Vector> intersectionVector = new List<Vector>();

            foreach (Polygon polygon in polygonList)
            {
                result.AddRange(ClipPolygonByPlane(polygon, plane, ref intersectionVector));
            }

            return result;
        }
        
        /// <summary>
        /// Returns the polygon object itself when it lies wholly inside; the same object, marked
        /// Discarded and emptied, when it lies wholly outside, so the caller's polygon is changed;
        /// otherwise new Clipped copies, one for each inside piece.
        /// </summary>
        private static List<Polygon> ClipPolygonByPlane(Polygon polygon, Plane plane, ref List<Vector> intersectionVector)
        {
            double tolerance = 1E-5;

            List<Polygon> result = new List<Polygon>();
            List<ClipXYZ> vertexArray = polygon.vertexArray.Select(v => new ClipXYZ(v)).ToList();
            int vertexCount = vertexArray.Count();

            foreach (ClipXYZ vertex in vertexArray)
            {
                // Normal·p + D is a true distance only for a unit normal, but only its sign
                // against the tolerance and its ratio at the crossings are used. Points up to 1E-5
                // on the negative side count as inside, so vertices lying on the plane are kept.
                vertex.distanceFromPlane = vertex.X * plane.Normal.X + vertex.Y * plane.Normal.Y + vertex.Z * plane.Normal.Z + plane.D;
                if (vertex.distanceFromPlane > -tolerance)
                {
                    vertex.inside = true;
                }
                else
                {
                    vertex.inside = false;
                }
            }

            // no intersection, remove this polygon
            if (vertexArray.All(v => !v.inside))
            {
                polygon.statusFlag = StatusField.Section_Discarded;
                polygon.vertexArray = new XYZ[0];
                result.Add(polygon);
                return result;
            }

            // no intersection, polygon is fully on the inside of the plane
            else if (vertexArray.All(v => v.inside))
            {
                result.Add(polygon);
                return result;
            }
            #region refine first
            // The ring gets a crossing point inserted after each edge that changes side: inside A,
            // outside B, inside C become A, X(A-B), B, X(B-C), C.
            List<ClipXYZ> intersectVertexArray = new List<ClipXYZ>();
            
            for (int i = 0; i < vertexCount; i++)
            {
                // Compute the vector from the current vertex to the next one.
                ClipXYZ vertex1 = vertexArray[i];
                ClipXYZ vertex2 = vertexArray[(i + 1) % vertexCount];

                intersectVertexArray.Add(vertex1);
                
                // if one is inside and one is outside, there is a intersection located on the edge
                if (vertex1.inside != vertex2.inside)
                {
                    // compute the intersection between the edge and the plane
                    ClipXYZ intersection = new ClipXYZ(vertex2.X - vertex2.distanceFromPlane * (vertex1.X - vertex2.X) / (vertex1.distanceFromPlane - vertex2.distanceFromPlane),
                        vertex2.Y - vertex2.distanceFromPlane * (vertex1.Y - vertex2.Y) / (vertex1.distanceFromPlane - vertex2.distanceFromPlane),
                        vertex2.Z - vertex2.distanceFromPlane * (vertex1.Z - vertex2.Z) / (vertex1.distanceFromPlane - vertex2.distanceFromPlane));
                    
                    // The crossing is v2 - d2·(v1 - v2)/(d1 - d2), interpolation to where the
                    // signed value is zero: v1.X = 0 with d1 = 2 and v2.X = 3 with d2 = -1 give X
                    // = 3 - (-1)(0-3)/3 = 2. One end lies above -1E-5 and the other not, so d1 -
                    // d2 is never zero. Crossings count as inside and record their own position in
                    // the ring.
                    intersection.isIntersectingEdge = true;
                    intersection.inside = true;
                    intersection.originalIndex = intersectVertexArray.Count();
                    intersectVertexArray.Add(intersection);
                }
            }

            // polygon is definitely intersected by the plane
            // look for 2 vertices that belong to different traversal
            // let it fall through if parttern like this: outside -> intersection -> intersection -> outside
            // only take the caes that forms a event horizon
            // like this: intersection -> outside -> outside -> intersection
            
            var potentialTraversalLink = intersectVertexArray.Where(v=> v.isIntersectingEdge);
            // A closed ring changes side an even number of times, so crossings come in pairs. They
            // are ordered along the line from the first crossing to the last, and neighbours in
            // that order are linked both ways; each link is a cut edge lying in the plane.
            if (potentialTraversalLink.Count() >= 2)
            {
                ClipXYZ origin = potentialTraversalLink.First();
                XYZ originVector = potentialTraversalLink.Last() - potentialTraversalLink.First();

                foreach (ClipXYZ v in potentialTraversalLink)
                {
                    // Crossings further along originVector than the origin get negative values and
                    // the origin gets 0: crossings at 0, 1, 2 and 3 along the line give 0, -1, -2,
                    // -3, sort as 3, 2, 1, 0 and pair as (3,2) and (1,0).
                    XYZ currentVector = origin - v;
                    double direction = currentVector.DotProduct(originVector);
                    int sign = direction > 0 ? 1 : -1;
                    v.distanceFromPoint = sign * v.DistanceTo(origin);
                }

                List<ClipXYZ> sorted = potentialTraversalLink.OrderBy(v => v.distanceFromPoint).ToList();

                for (int pairId = 0; pairId < sorted.Count(); pairId += 2)
                {
                    int id1 = sorted[pairId].originalIndex;
                    int id2 = sorted[pairId + 1].originalIndex;
                    intersectVertexArray[id1].linkIndex = id2;
                    intersectVertexArray[id2].linkIndex = id1;
                    Vector vector = new Vector(intersectVertexArray[id1], intersectVertexArray[id2], plane.Normal);
                }
            }

            // Each pass traces one closed piece, starting from the first unvisited inside entry
            // and walking the ring forward past outside vertices. At a linked crossing whose next
            // ring entry is outside, the walk jumps to the paired crossing, adds it and carries on
            // after it, until it returns to the start point. A concave face can therefore yield
            // several pieces, such as a U shape cut across both arms giving four crossings and two
            // pieces.
            while (intersectVertexArray.Count(v => !v.visited && v.inside) > 0)
            {
                // take one unvisited spot
                List<ClipXYZ> vertexList = new List<ClipXYZ>();
                int currentIndex = intersectVertexArray.FindIndex(v => !v.visited && v.inside);
                ClipXYZ loopStart = intersectVertexArray[currentIndex];
                do
                {                   
                    intersectVertexArray[currentIndex].visited = true;

                    if (intersectVertexArray[currentIndex].inside)
                    {
                        vertexList.Add(intersectVertexArray[currentIndex]);
                        if (intersectVertexArray[currentIndex].linkIndex != -1)
                        {
                            int lookahead = (currentIndex + 1) % intersectVertexArray.Count();
                            if (!intersectVertexArray[lookahead].inside)
                            {
                                currentIndex = intersectVertexArray[currentIndex].linkIndex;
                                // Landing on the start point means the jump closed the piece, so
                                // the walk ends without adding the start twice.
                                if (intersectVertexArray[currentIndex].DistanceTo(loopStart) < tolerance)
                                {
                                    break;
                                }
                                if (!intersectVertexArray[currentIndex].visited)
                                {
                                    intersectVertexArray[currentIndex].visited = true;
                                    vertexList.Add(intersectVertexArray[currentIndex]);
                                }
                            }
                        }
                    }
                    // After a jump, the walk resumes at the entry just after the linked crossing.
                    currentIndex = (1 + currentIndex) % intersectVertexArray.Count();
                }
                while (loopStart.DistanceTo(intersectVertexArray[currentIndex]) > tolerance);

                // Near-duplicate points left where a crossing falls on or next to an original
                // vertex are removed, and pieces with fewer than three points are dropped.
                vertexList = ReturnValidVertices(vertexList);
                if (vertexList.Count() < 3)
                {
                    continue;
                }
                // Each piece copies the source face's id, colour and surface values, gets its own
                // vertex array, is marked Clipped and has its normal recomputed from the new ring.
                Polygon polygonResult = new Polygon(polygon);
                polygonResult.vertexArray = vertexList.ToArray();
                polygonResult.statusFlag = StatusField.Section_Clipped;
                polygonResult.normal = polygonResult.findNormal();
                result.Add(polygonResult);
            }
            #endregion
            return result;
        }

        /// <summary>
        /// Compares each point with the next one, wrapping from the last to the first. Where a
        /// crossing and an original vertex lie within tolerance of each other, the original vertex
        /// is kept and the crossing dropped, whichever comes first. If fewer than three points
        /// would remain, the input list is returned unchanged.
        /// </summary>
        private static List<ClipXYZ> ReturnValidVertices(List<ClipXYZ> vertices, double tolerance = 1E-4)
        {
            List<ClipXYZ> newVertices = new List<ClipXYZ>();

            for (int i = 0; i < vertices.Count(); i++)
            {
                int next = (i + 1 + vertices.Count()) % vertices.Count();

                // case i: extremely short distance between a intersection vertex and a following inside vertex, the intersection vertex is dropped
                if (vertices[i].DistanceTo(vertices[next]) < tolerance &&
                    vertices[i].isIntersectingEdge && !vertices[next].isIntersectingEdge)
                {
                }
                // case i: extremely short distance between a inside vertex with a intersection edge, we want to reserve the inside vertex
                else if (vertices[i].DistanceTo(vertices[next]) < tolerance &&
                    vertices[next].isIntersectingEdge && !vertices[i].isIntersectingEdge)
                {
                    newVertices.Add(vertices[i]);
                    // Skips the following crossing, which was just judged a duplicate of this
                    // vertex.
                    i++;
                }
                else
                {
                    newVertices.Add(vertices[i]);
                }
            }
            if (newVertices.Count < 3)
                newVertices = vertices;
            return newVertices;
        }
        #endregion

        #region Function
        /// <summary>
        /// Reads the little-endian layout: an int32 plane count and four floats per plane (normal
        /// X, Y, Z, then D); an int32 solid count; and for each solid two int16 flags, the id, a
        /// length-prefixed name, layer, colour, 16 matrix floats and a group count. Each group
        /// holds a face count, and each face its id, transmittance, colour, reflectance, vertex
        /// count and three floats per vertex. A fixed-size read past the end of the stream throws
        /// EndOfStreamException.
        /// </summary>
        private static void ReadBinaryFile(string inputFilePath, List<SolidStruct> solidList, List<Plane> planeList)
        {
            using (FileStream inputFile = new FileStream(inputFilePath, FileMode.Open))
            {
                using (BinaryReader binaryInput = new BinaryReader(inputFile))
                {
                    int planeCount = binaryInput.ReadInt32();
                    for (int i = 0; i < planeCount; i++)
                    {
                        float nX = binaryInput.ReadSingle();
                        float nY = binaryInput.ReadSingle();
                        float nZ = binaryInput.ReadSingle();
                        float d = binaryInput.ReadSingle();
                        planeList.Add(new Plane(new XYZ(nX, nY, nZ), d));
                    }
                    int numSolids = binaryInput.ReadInt32();
                    for (int solidId = 0; solidId < numSolids; solidId++)
                    {
                        SolidStruct solid = new SolidStruct();
                        solid.statusFlag = (StatusField)binaryInput.ReadInt16(); // cull flag
                        solid.kDopType = (KDopType)binaryInput.ReadInt16(); // kDOP type
                        solid.id = binaryInput.ReadInt32(); // id
                        solid.name = binaryInput.ReadRLEString(); // name
                        solid.layer = binaryInput.ReadInt32(); // layer id
                        solid.color = binaryInput.ReadInt32(); // color
                        float[] matrixData = new float[16];
                        for (int matrixId = 0; matrixId < 16; matrixId++)
                        {
                            matrixData[matrixId] = binaryInput.ReadSingle();
                        }
                        // An all-zero matrix means no transform and is read as identity. Any
                        // non-zero entry keeps the stored matrix.
                        if (matrixData.All(m => m == 0))
                        {
                            solid.transformToOrigin = Matrix3D.Identity;
                        }
                        else
                        {
                            // Matrix3D takes its values row by row, M11 to M14, M21 to M24, M31 to
                            // M34, then OffsetX, OffsetY, OffsetZ and M44, which is the order
                            // WriteBinaryFile saves them in.
                            solid.transformToOrigin = new Matrix3D(matrixData[0], matrixData[1], matrixData[2], matrixData[3],
                                                                    matrixData[4], matrixData[5], matrixData[6], matrixData[7],
                                                                    matrixData[8], matrixData[9], matrixData[10], matrixData[11],
                                                                    matrixData[12], matrixData[13], matrixData[14], matrixData[15]);
                        }

                        int collectionGroupSize = binaryInput.ReadInt32(); // number of face collection group
                        solid.group_faces = new List<List<Polygon>>();
                        for (int groupId = 0; groupId < collectionGroupSize; groupId++)
                        {
                            int collectionSize = binaryInput.ReadInt32(); // number of face data
                            List<Polygon> facesList = new List<Polygon>();
                            for (int polygonId = 0; polygonId < collectionSize; polygonId++)
                            {
                                Polygon polygon = new Polygon();
                                polygon.id = binaryInput.ReadInt32(); // face id
                                polygon.transmittance = binaryInput.ReadSingle(); // transmittance
                                polygon.color = binaryInput.ReadInt32(); // color
                                polygon.reflectance = binaryInput.ReadSingle(); // reflectance
                                int vertexCount = binaryInput.ReadInt32(); // number of vertices
                                polygon.vertexArray = new XYZ[vertexCount];
                                for (int vertexId = 0; vertexId < vertexCount; vertexId++)
                                {
                                    float x = binaryInput.ReadSingle();
                                    float y = binaryInput.ReadSingle();
                                    float z = binaryInput.ReadSingle();
                                    polygon.vertexArray[vertexId] = new XYZ(x, y, z);
                                }
                                // Normals are not stored in the file; they come from the vertex
                                // winding, so the order of the vertices in the file sets which way
                                // a face points.
                                polygon.normal = polygon.findNormal();
                                facesList.Add(polygon);
                            } // end for each face data, with matching ID
                            solid.group_faces.Add(facesList);
                        } // end for collection group size is counted
                        solidList.Add(solid);
                    } // end for all solid has been read
                } // end using binaryInput
            } // end using inputFile
        }

        /// <summary>
        /// Writes the layout ReadBinaryFile reads, with a plane count of 0 and no planes, so the
        /// output can be read back the same way. Matrix and vertex values are narrowed from double
        /// to float. Face flags and normals are not written; only the solid's flag records the
        /// clipping result.
        /// </summary>
        private static void WriteBinaryFile(string outputFilePath, ConcurrentBag<SolidStruct> sectionOutput)
        {
            using (FileStream outputFile = new FileStream(outputFilePath, FileMode.Create))
            {
                using (BinaryWriter binaryOutput = new BinaryWriter(outputFile))
                {
                    // Zero planes, in the slot where the input file holds its plane count.
                    binaryOutput.WriteInteger(0);
                    // Write(int) produces the same four bytes as WriteInteger.
                    binaryOutput.Write(sectionOutput.Count()); // number of solids

                    foreach (SolidStruct solid in sectionOutput)
                    {
                        binaryOutput.WriteInteger16((short)solid.statusFlag); // cull flag
                        binaryOutput.WriteInteger16((short)solid.kDopType); // kDOP type
                        binaryOutput.WriteInteger(solid.id); // id                       
                        binaryOutput.WriteRLEString(solid.name); // name
                        binaryOutput.WriteInteger(solid.layer); // layer id
                        binaryOutput.WriteInteger(solid.color); // color
                        binaryOutput.WriteFloat((float)solid.transformToOrigin.M11);
                        binaryOutput.WriteFloat((float)solid.transformToOrigin.M12);
                        binaryOutput.WriteFloat((float)solid.transformToOrigin.M13);
                        binaryOutput.WriteFloat((float)solid.transformToOrigin.M14);
                        binaryOutput.WriteFloat((float)solid.transformToOrigin.M21);
                        binaryOutput.WriteFloat((float)solid.transformToOrigin.M22);
                        binaryOutput.WriteFloat((float)solid.transformToOrigin.M23);
                        binaryOutput.WriteFloat((float)solid.transformToOrigin.M24);
                        binaryOutput.WriteFloat((float)solid.transformToOrigin.M31);
                        binaryOutput.WriteFloat((float)solid.transformToOrigin.M32);
                        binaryOutput.WriteFloat((float)solid.transformToOrigin.M33);
                        binaryOutput.WriteFloat((float)solid.transformToOrigin.M34);
                        binaryOutput.WriteFloat((float)solid.transformToOrigin.OffsetX);
                        binaryOutput.WriteFloat((float)solid.transformToOrigin.OffsetY);
                        binaryOutput.WriteFloat((float)solid.transformToOrigin.OffsetZ);
                        binaryOutput.WriteFloat((float)solid.transformToOrigin.M44);

                        binaryOutput.WriteInteger(solid.group_faces.Count()); // number of collection group
                        foreach (List<Polygon> collection in solid.group_faces)
                        {
                            binaryOutput.WriteInteger(collection.Count()); // number of face collection

                            foreach (Polygon polygon in collection)
                            {
                                binaryOutput.WriteInteger(polygon.id); // id
                                binaryOutput.WriteFloat(polygon.transmittance); // transmittance
                                binaryOutput.WriteInteger(polygon.color); // color
                                binaryOutput.WriteFloat(polygon.reflectance); // reflectance
                                binaryOutput.WriteInteger(polygon.vertexArray.Count()); // number of xyzs
                                for (int i = 0; i < polygon.vertexArray.Count(); i++)
                                {
                                    binaryOutput.WriteXYZ(polygon.vertexArray[i]);
                                }
                            }
                        }
                    } // end for solid output
                } // end binaryOutput
            } // end outputFile
        }
        #endregion
    }
}
