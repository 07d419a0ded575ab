/*
 * Computes k-DOP bounding volumes from polygons, vertex lists or triangle lists: K = 6 is an
 * axis-aligned box, and K = 10 adds two vertical diagonal slab pairs, x+y and x−y. Each
 * constructor fills the parallel arrays Distances, Normals and PointsOnPlane, with minima in the
 * first half and maxima from K/2 on, and every later method reads them by these fixed indices.
 * Get10DopAsPolygon turns the ten planes into a prism by intersecting neighbouring side planes
 * with the top and bottom planes through PlaneIntersectAtPoint. GetVolume multiplies the area of
 * that prism's bottom face, measured by Area, by the Z extent. findRotationalTransformedDegree
 * rebuilds 6-DOPs from rotated triangles to pick the rotation angle about an axis that gives the
 * smallest box.
 */
using Quaternion = System.Windows.Media.Media3D.Quaternion;
using Matrix3D = System.Windows.Media.Media3D.Matrix3D;
using Vector3D = System.Windows.Media.Media3D.Vector3D;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Eng_KDop
{
    /// <summary>
    /// For K = 6, Distances holds 0 minX, 1 minY, 2 minZ, 3 maxX, 4 maxY, 5 maxZ. For K = 10 it
    /// holds 0 minX, 1 minY, 2 minZ, 3 min(x+y), 4 min(x−y), 5 maxX, 6 maxY, 7 maxZ, 8 max(x+y), 9
    /// max(x−y). Index i and index i + K/2 bound the same slab from its two sides.
    /// </summary>
    public class KDop
    {
        /// <summary>
        /// Plane offsets in the index layout above. The diagonal entries are plain sums and
        /// differences of X and Y, not Euclidean distances.
        /// </summary>
        public double[] Distances;
        /// <summary>
        /// Outward normals matching Distances by index: the minimum planes face the negative
        /// direction and the maximum planes face the positive one. Diagonal normals such as (1,1,0)
        /// are not unit length, which PlaneIntersectAtPoint tolerates because it takes n·p as the
        /// offset.
        /// </summary>
        public XYZ[] Normals;
        /// <summary>
        /// One point on each plane, always placed on a coordinate axis, for use with
        /// PlaneIntersectAtPoint.
        /// </summary>
        public XYZ[] PointsOnPlane;
        /// <summary>
        /// Plane count. Only 6 and 10 get their own branches below; the constructors write indices
        /// 0–2 and K/2 to K/2+2 whatever K is.
        /// </summary>
        public int K;
        public Quaternion X_Rotation;
        public Quaternion Y_Rotation;
        public Quaternion Z_Rotation;
        public Matrix3D transform;

        /// <summary>
        /// Bounds every vertex of every polygon and fills the three arrays in the layout described
        /// on the class.
        /// </summary>
        public KDop(List<Polygon> polygonList, int k = 6)
        {
            K = k;
            // The bounds are seeded from the first vertex of the first polygon. If the list is
            // empty, or that polygon has no vertices, the seed is a default-constructed XYZ, and
            // that value then takes part in the min/max.
            XYZ firstVertex = new XYZ();
            if (polygonList.Count > 0 && polygonList[0].vertexArray.Length > 0)
            {
                firstVertex = polygonList[0].vertexArray[0];
            }
            double minimumX = firstVertex.X, minimumZ;
            double maximumX = firstVertex.X, maximumZ;
            double minimumY = firstVertex.Y;
            double maximumY = firstVertex.Y;
            minimumZ = firstVertex.Z;
            maximumZ = firstVertex.Z;

            foreach (var pl in polygonList)
            {
                foreach (var vertex in pl.vertexArray)
                {
                    
                    minimumX = Math.Min(minimumX, vertex.X);
                    maximumX = Math.Max(maximumX, vertex.X);
                    minimumY = Math.Min(minimumY, vertex.Y);
                    maximumY = Math.Max(maximumY, vertex.Y);
                    minimumZ = Math.Min(minimumZ, vertex.Z);
                    maximumZ = Math.Max(maximumZ, vertex.Z);
                }

            }
            Distances = new double[k];
            Normals = new XYZ[k];
            PointsOnPlane = new XYZ[k];
            // The minima fill indices 0–2 and the maxima start at K/2. That is indices 3–5 for K =
            // 6 and indices 5–7 for K = 10.
            Distances[0] = minimumX; Distances[1] = minimumY; Distances[2] = minimumZ;
            Distances[k / 2] = maximumX; Distances[k / 2 + 1] = maximumY; Distances[k / 2 + 2] = maximumZ;
            // The minimum planes face the negative axes and the maximum planes face the positive
            // axes, so every normal points out of the volume.
            Normals[0] = new XYZ(-1, 0, 0);
            Normals[1] = new XYZ(0, -1, 0);
            Normals[2] = new XYZ(0, 0, -1);
            Normals[k / 2 + 0] = new XYZ(1, 0, 0);
            Normals[k / 2 + 1] = new XYZ(0, 1, 0);
            Normals[k / 2 + 2] = new XYZ(0, 0, 1);
            // A plane with normal (-1,0,0) through (minX,0,0) is the plane x = minX. The other
            // five axis planes pair up the same way.
            PointsOnPlane[0] = new XYZ(Distances[0], 0, 0);
            PointsOnPlane[1] = new XYZ(0, Distances[1], 0);
            PointsOnPlane[2] = new XYZ(0, 0, Distances[2]);
            PointsOnPlane[k / 2] = new XYZ(Distances[k / 2], 0, 0);
            PointsOnPlane[k / 2 + 1] = new XYZ(0, Distances[k / 2 + 1], 0);
            PointsOnPlane[k / 2 + 2] = new XYZ(0, 0, Distances[k / 2 + 2]);
            // Only K = 10 adds the diagonal slabs, which ignore Z and so stand vertically.
            if (K == 10)
            {
                double d3 = 0, d4 = 0;
                // Both ends of each diagonal slab are seeded from the same vertex that seeded the
                // axis bounds. Passing the array elements as out arguments writes them in place.
                getDistance10(firstVertex, out Distances[3], out Distances[4]);
                Distances[8] = Distances[3];
                Distances[9] = Distances[4];
                // (-1,-1,0) pairs with min(x+y) in slot 3 and (1,1,0) with max(x+y) in slot 8.
                // (-1,1,0) pairs with min(x−y) in slot 4 and (1,-1,0) with max(x−y) in slot 9, so
                // each normal faces outward.
                Normals[3] = new XYZ(-1, -1, 0);
                Normals[4] = new XYZ(-1, 1, 0);
                Normals[8] = new XYZ(1, 1, 0);
                Normals[9] = new XYZ(1, -1, 0);
                // Example: the vertices (0,0), (10,0) and (0,10) give x+y values 0, 10, 10 and x−y
                // values 0, 10, −10. So slot 3 = 0, slot 8 = 10, slot 4 = −10 and slot 9 = 10.
                foreach (var polygon in polygonList)
                {
                    foreach (var vertex in polygon.vertexArray)
                    {
                        getDistance10(vertex, out d3, out d4);
                        Distances[3] = Math.Min(Distances[3], d3);
                        Distances[4] = Math.Min(Distances[4], d4);
                        Distances[8] = Math.Max(Distances[8], d3);
                        Distances[9] = Math.Max(Distances[9], d4);
                    }
                }
               
                // The offset is placed on X because (d,0,0) satisfies both x+y = d and x−y = d.
                PointsOnPlane[3] = new XYZ(Distances[3], 0, 0);
                PointsOnPlane[4] = new XYZ(Distances[4], 0, 0);
                PointsOnPlane[8] = new XYZ(Distances[8], 0, 0);
                PointsOnPlane[9] = new XYZ(Distances[9], 0, 0);
                
            }

        }
        /// <summary>
        /// Same bounds and layout as the polygon constructor, taken over a flat vertex list. An
        /// empty list leaves every bound equal to the default-constructed XYZ seed.
        /// </summary>
        public KDop(List<XYZ> allVertexList, int k = 6)
        {
            K = k;
            XYZ firstVertex = new XYZ();
            if (allVertexList.Count > 0)
            {
                firstVertex = allVertexList.First();
            }
            double minimumX = firstVertex.X, minimumZ;
            double maximumX = firstVertex.X, maximumZ;
            double minimumY = firstVertex.Y;
            double maximumY = firstVertex.Y;
            minimumZ = firstVertex.Z;
            maximumZ = firstVertex.Z;

            foreach (var vertex in allVertexList)
            {

                minimumX = Math.Min(minimumX, vertex.X);
                maximumX = Math.Max(maximumX, vertex.X);
                minimumY = Math.Min(minimumY, vertex.Y);
                maximumY = Math.Max(maximumY, vertex.Y);
                minimumZ = Math.Min(minimumZ, vertex.Z);
                maximumZ = Math.Max(maximumZ, vertex.Z);
            }

            Distances = new double[k];
            Normals = new XYZ[k];
            PointsOnPlane = new XYZ[k];
            Distances[0] = minimumX; Distances[1] = minimumY; Distances[2] = minimumZ;
            Distances[k / 2] = maximumX; Distances[k / 2 + 1] = maximumY; Distances[k / 2 + 2] = maximumZ;
            Normals[0] = new XYZ(-1, 0, 0);
            Normals[1] = new XYZ(0, -1, 0);
            Normals[2] = new XYZ(0, 0, -1);
            Normals[k / 2 + 0] = new XYZ(1, 0, 0);
            Normals[k / 2 + 1] = new XYZ(0, 1, 0);
            Normals[k / 2 + 2] = new XYZ(0, 0, 1);
            PointsOnPlane[0] = new XYZ(Distances[0], 0, 0);
            PointsOnPlane[1] = new XYZ(0, Distances[1], 0);
            PointsOnPlane[2] = new XYZ(0, 0, Distances[2]);
            PointsOnPlane[k / 2] = new XYZ(Distances[k / 2], 0, 0);
            PointsOnPlane[k / 2 + 1] = new XYZ(0, Distances[k / 2 + 1], 0);
            PointsOnPlane[k / 2 + 2] = new XYZ(0, 0, Distances[k / 2 + 2]);
            if (K == 10)
            {
                double d3 = 0, d4 = 0;
                getDistance10(firstVertex, out Distances[3], out Distances[4]);
                Distances[8] = Distances[3];
                Distances[9] = Distances[4];
                Normals[3] = new XYZ(-1, -1, 0);
                Normals[4] = new XYZ(-1, 1, 0);
                Normals[8] = new XYZ(1, 1, 0);
                Normals[9] = new XYZ(1, -1, 0);
                foreach (var vertex in allVertexList)
                {
                    getDistance10(vertex, out d3, out d4);
                    Distances[3] = Math.Min(Distances[3], d3);
                    Distances[4] = Math.Min(Distances[4], d4);
                    Distances[8] = Math.Max(Distances[8], d3);
                    Distances[9] = Math.Max(Distances[9], d4);
                }
               
                PointsOnPlane[3] = new XYZ(Distances[3], 0, 0);
                PointsOnPlane[4] = new XYZ(Distances[4], 0, 0);
                PointsOnPlane[8] = new XYZ(Distances[8], 0, 0);
                PointsOnPlane[9] = new XYZ(Distances[9], 0, 0);

            }

        }

        /// <summary>
        /// Returns the midpoint of the three axis slabs, reading each maximum at K/2 + axis; for
        /// example, an X slab from 2 to 6 gives X = 4. The diagonal slabs are not used, so for K =
        /// 10 this is the centre of the axis-aligned box.
        /// </summary>
        internal XYZ GetCenter()
        {
            return new XYZ((Distances[K/2+0]+Distances[0])/2, (Distances[K / 2 + 1] + Distances[1]) / 2,(Distances[ K / 2 + 2]+ Distances[2])/2);
        }
        /// <summary>
        /// Bounds every point of every array; each array is read to its full length. An empty list
        /// returns right after setting K and leaves Distances, Normals and PointsOnPlane null.
        /// GetVolume then reports 0 through its catch, while methods that index the arrays throw
        /// NullReferenceException. A non-empty list needs a first array with at least one point,
        /// because that point seeds the bounds.
        /// </summary>
        public KDop(List<XYZ[]> TriList, int k = 6)
        {
            K = k;
            if (TriList.Count == 0)
            {
                return;
            }
            double minX = TriList[0][0].X;
            double minY = TriList[0][0].Y;
            double minZ = TriList[0][0].Z;
            double maxX = TriList[0][0].X;
            double maxY = TriList[0][0].Y;
            double maxZ = TriList[0][0].Z;
            foreach (var triList in TriList)
            {
                for (int i = 0; i < triList.Length; i++)
                {
                    minX = Math.Min(minX, triList[i].X);
                    maxX = Math.Max(maxX, triList[i].X);
                    minY = Math.Min(minY, triList[i].Y);
                    maxY = Math.Max(maxY, triList[i].Y);
                    minZ = Math.Min(minZ, triList[i].Z);
                    maxZ = Math.Max(maxZ, triList[i].Z);
                }
            }
            Distances = new double[k];
            Normals = new XYZ[k];
            PointsOnPlane = new XYZ[k];
            Distances[0] = minX;
            Distances[1] = minY;
            Distances[2] = minZ;
            Distances[k / 2] = maxX;
            Distances[k / 2 + 1] = maxY;
            Distances[k / 2 + 2] = maxZ;
            Normals[0] = new XYZ(-1, 0, 0);
            Normals[1] = new XYZ(0, -1, 0);
            Normals[2] = new XYZ(0, 0, -1);
            Normals[k / 2 + 0] = new XYZ(1, 0, 0);
            Normals[k / 2 + 1] = new XYZ(0, 1, 0);
            Normals[k / 2 + 2] = new XYZ(0, 0, 1);
            PointsOnPlane[0] = new XYZ(Distances[0], 0, 0);
            PointsOnPlane[1] = new XYZ(0, Distances[1], 0);
            PointsOnPlane[2] = new XYZ(0, 0, Distances[2]);
            PointsOnPlane[k / 2] = new XYZ(Distances[k / 2], 0, 0);
            PointsOnPlane[k / 2 + 1] = new XYZ(0, Distances[k / 2 + 1], 0);
            PointsOnPlane[k / 2 + 2] = new XYZ(0, 0, Distances[k / 2 + 2]);
            if (K == 10)
            {
                double d3 = 0, d4 = 0;
                // The diagonal bounds are seeded from the same first point as the axis bounds.
                getDistance10(TriList[0][0], out Distances[3], out Distances[4]);
                Distances[8] = Distances[3];
                Distances[9] = Distances[4];
                Normals[3] = new XYZ(-1, -1, 0);
                Normals[4] = new XYZ(-1, 1, 0);
                Normals[8] = new XYZ(1, 1, 0);
                Normals[9] = new XYZ(1, -1, 0);
                foreach (var triList in TriList)
                {
                    for (int i = 0; i < triList.Count(); i++)
                    {
                        getDistance10(triList[i], out d3, out d4);
                        Distances[3] = Math.Min(Distances[3], d3);
                        Distances[4] = Math.Min(Distances[4], d4);
                        Distances[8] = Math.Max(Distances[8], d3);
                        Distances[9] = Math.Max(Distances[9], d4);
                    }
                }
                PointsOnPlane[3] = new XYZ(Distances[3], 0, 0);
                PointsOnPlane[4] = new XYZ(Distances[4], 0, 0);
                PointsOnPlane[8] = new XYZ(Distances[8], 0, 0);
                PointsOnPlane[9] = new XYZ(Distances[9], 0, 0);
                
            }
        }
        /// <summary>
        /// These three extents read the K = 6 layout. Under K = 10, index 3 is min(x+y), so these
        /// results would not be axis extents.
        /// </summary>
        public double getDeltaX6()
        {
            return Distances[3] - Distances[0];
        }
        public double getDeltaY6()
        {
            return Distances[4] - Distances[1];
        }
        public double getDeltaZ6()
        {
            return Distances[5] - Distances[2];
        }
        /// <summary>
        /// Projects a point onto the two diagonal directions without normalising them; for example,
        /// (3,1,z) gives d3 = 4 and d4 = 2.
        /// </summary>
        private void getDistance10(XYZ pt, out double d3, out double d4)
        {
            d3 = pt.X + pt.Y;
            d4 = pt.X - pt.Y;
        }

        /// <summary>
        /// Builds the K = 10 volume as a vertical prism. The eight side planes form a ring around
        /// Z, and each kept side plane becomes a quad whose corners are where it meets its kept
        /// neighbours at the top plane (maxZ, index 7) and the bottom plane (minZ, index 2).
        /// Returns the side quads, then the top cap, then the bottom cap; GetVolume reads the
        /// bottom cap through Last(). Requires the K = 10 layout.
        /// </summary>
        public List<Polygon> Get10DopAsPolygon()
        {
            List<Polygon> polygons = new List<Polygon>();
            double minZ = Distances[2];
            XYZ minZnormal = Normals[2];
            XYZ minZPoint = new XYZ(0, 0, minZ);
            double maxZ = Distances[7];
            XYZ maxZnormal = Normals[7];
            XYZ maxZPoint = new XYZ(0, 0, maxZ);
            // Ring order by outward normal: −X, (−1,−1), −Y, (1,−1), +X, (1,1), +Y, (−1,1). This
            // turns counterclockwise in 45-degree steps, with axis planes in the even slots and
            // diagonal planes in the odd slots.
            XYZ[] PlanePoints = new XYZ[8];
            XYZ[] PlaneNormals = new XYZ[8];
            PlanePoints[0] = PointsOnPlane[0];
            PlaneNormals[0] = Normals[0];
            PlanePoints[1] = PointsOnPlane[3];
            PlaneNormals[1] = Normals[3];
            PlanePoints[2] = PointsOnPlane[1];
            PlaneNormals[2] = Normals[1];
            PlanePoints[3] = PointsOnPlane[9];
            PlaneNormals[3] = Normals[9];
            PlanePoints[4] = PointsOnPlane[5];
            PlaneNormals[4] = Normals[5];
            PlanePoints[5] = PointsOnPlane[8];
            PlaneNormals[5] = Normals[8];
            PlanePoints[6] = PointsOnPlane[6];
            PlaneNormals[6] = Normals[6];
            PlanePoints[7] = PointsOnPlane[4];
            PlaneNormals[7] = Normals[4];

            Polygon p1 = new Polygon();
            List<XYZ> VertexList1 = new List<XYZ>();
            Polygon p2 = new Polygon();
            List<XYZ> VertexList2 = new List<XYZ>();
            // Marks the diagonal planes that barely clip the box, so the second pass can skip
            // them.
            bool[] indexToRemove = new bool[8];
            for (int i = 0; i < 8; i++)
            {
                Polygon p = new Polygon();

                // Previous ring neighbour, wrapping from slot 0 to slot 7.
                int index1 = (i == 0 ? 7 : i - 1);
                // Neighbouring ring planes are 45 degrees apart and are never parallel to the top
                // or bottom plane, so the triple product is nonzero and a corner point is always
                // returned.
                XYZ un = PlaneIntersectAtPoint(PlaneNormals[i], PlaneNormals[index1], maxZnormal, PlanePoints[i], PlanePoints[index1], maxZPoint);
                XYZ ln = PlaneIntersectAtPoint(PlaneNormals[i], PlaneNormals[index1], minZnormal, PlanePoints[i], PlanePoints[index1], minZPoint);
                int index = (i + 1) % 8;
                XYZ un2 = PlaneIntersectAtPoint(PlaneNormals[i], PlaneNormals[index], maxZnormal, PlanePoints[i], PlanePoints[index], maxZPoint);
                XYZ ln2 = PlaneIntersectAtPoint(PlaneNormals[i], PlaneNormals[index], minZnormal, PlanePoints[i], PlanePoints[index], minZPoint);
                // Axis planes are always kept. A diagonal plane is dropped when its top edge
                // between the two neighbour corners is 0.2 or shorter. Example: for a box spanning
                // 0..10 in X and Y, min(x+y) = 0, so plane 1 meets both x = 0 and y = 0 at (0,0).
                // Its edge length is 0, so it is dropped, and a plain box ends with four side
                // faces.
                if (un.DistanceTo(un2) > 0.2 || i % 2 == 0)
                    indexToRemove[i] = false;
                else
                    indexToRemove[i] = true;
            }
            for (int i = 0; i < 8; i++)
            {
                if (indexToRemove[i])
                    continue;
                Polygon p = new Polygon();
                

                XYZ un = new XYZ(), un2 = new XYZ(), ln = new XYZ(), ln2 = new XYZ();
                int index1 = i == 0 ? 7 : i - 1;
                // A dropped previous neighbour is always an odd, diagonal slot. Stepping back once
                // more lands on an even axis plane, which is never dropped and sits 90 degrees
                // away, so the corner still exists.
                if (indexToRemove[index1 ] == false)
                {
                    un = PlaneIntersectAtPoint(PlaneNormals[i], PlaneNormals[index1], maxZnormal, PlanePoints[i], PlanePoints[index1], maxZPoint);
                    ln = PlaneIntersectAtPoint(PlaneNormals[i], PlaneNormals[index1], minZnormal, PlanePoints[i], PlanePoints[index1], minZPoint);
                }
                else
                {
                    index1--;
                    if (index1 < 0)
                        index1 = 6;
                    un = PlaneIntersectAtPoint(PlaneNormals[i], PlaneNormals[index1], maxZnormal, PlanePoints[i], PlanePoints[index1], maxZPoint);
                    ln = PlaneIntersectAtPoint(PlaneNormals[i], PlaneNormals[index1], minZnormal, PlanePoints[i], PlanePoints[index1], minZPoint);
                }
                // The same holds for the next neighbour: if the odd slot i+1 was dropped, slot
                // (i+2)%8 is an even, kept axis plane.
                if (indexToRemove[(i+1)%8] == false)
                {
                    un2 = PlaneIntersectAtPoint(PlaneNormals[i], PlaneNormals[(i + 1) % 8], maxZnormal, PlanePoints[i], PlanePoints[(i + 1) % 8], maxZPoint);
                    ln2 = PlaneIntersectAtPoint(PlaneNormals[i], PlaneNormals[(i + 1) % 8], minZnormal, PlanePoints[i], PlanePoints[(i + 1) % 8], minZPoint);
                }
                else
                {
                    un2 = PlaneIntersectAtPoint(PlaneNormals[i], PlaneNormals[(i + 2) % 8], maxZnormal, PlanePoints[i], PlanePoints[(i + 2) % 8], maxZPoint);
                    ln2 = PlaneIntersectAtPoint(PlaneNormals[i], PlaneNormals[(i + 2) % 8], minZnormal, PlanePoints[i], PlanePoints[(i + 2) % 8], minZPoint);
                }
                // A face is added only when all four corners exist; PlaneIntersectAtPoint returns
                // null only for a zero determinant.
                if (un != null && un2!=null && ln2 != null && ln != null)
                {
                    // The corners go bottom-previous, bottom-next, top-next, top-previous, so they
                    // walk the face as a closed loop and the derived normal follows that loop.
                    p.vertexArray = new XYZ[4];
                    p.vertexArray[0] = ln;
                    p.vertexArray[1] = ln2;
                    p.vertexArray[2] = un2;
                    p.vertexArray[3] = un;
                    p.normal = XYZ.FindNormalFromVertices(p.vertexArray);

                    polygons.Add(p);
                    // Each face contributes only its top corner shared with the previous
                    // neighbour. Going around the ring, these points trace the octagon in ring
                    // order. A point within 0.001 of the last one added is skipped, so coinciding
                    // corners appear once.
                    XYZ v1 = new XYZ(un.X, un.Y, maxZPoint.Z);
                    if (VertexList1.LastOrDefault() == null || VertexList1.Last().DistanceTo(v1) > 0.001)
                        VertexList1.Add(v1);
                    // The bottom cap uses the same X and Y as the top cap, set at minZ.
                    XYZ v2 = new XYZ(un.X, un.Y, minZPoint.Z);
                    if (VertexList2.LastOrDefault() == null || VertexList2.Last().DistanceTo(v2) > 0.001)
                        VertexList2.Add(v2);
                }
            }
            p1.vertexArray = VertexList1.ToArray();
            // The top cap is reversed if its winding gives −Z, so that it faces +Z.
            if(XYZ.FindNormalFromVertices(p1.vertexArray).IsAlmostEqualTo(-XYZ.BasisZ))
                Array.Reverse(p1.vertexArray);
            p2.vertexArray = VertexList2.ToArray();
            // The bottom cap is reversed the opposite way, so that it faces −Z.
            if (XYZ.FindNormalFromVertices(p2.vertexArray).IsAlmostEqualTo(XYZ.BasisZ))
                Array.Reverse(p2.vertexArray);
            polygons.Add(p1);
            polygons.Add(p2);
            return polygons;
        }

        /// <summary>
        /// Finds the point common to three planes, each given by a normal ni and a point pi. It
        /// uses x = (d1(n2×n3) + d2(n3×n1) + d3(n1×n2)) / (n1·(n2×n3)) with di = ni·pi, so the
        /// normals need not be unit length. Example: axis normals through (2,0,0), (0,3,0) and
        /// (0,0,4) give a denominator of 1 and the result (2,3,4).
        /// </summary>
        public static XYZ PlaneIntersectAtPoint(XYZ n1, XYZ n2, XYZ n3, XYZ p1,XYZ p2, XYZ p3)
        {
            double denominator = n2.CrossProduct(n3).DotProduct(n1);
            // Only an exactly zero triple product returns null; nearly parallel planes give very
            // large coordinates instead.
            if (denominator == 0)
                return null;
            double d1 = n1.DotProduct(p1);
            double d2 = n2.DotProduct(p2);
            double d3 = n3.DotProduct(p3);
            var part1 = (d1 * (n2.CrossProduct(n3)));
            var part2 = (d2 * (n3.CrossProduct(n1)));
            var part3 = (d3 * (n1.CrossProduct(n2)));
            return (part1+part2+part3)/ denominator;
        }

        /// <summary>
        /// Returns the surface area of a box: 2·w·h + 2·l·h + 2·w·l. For example, extents 2, 3, 4
        /// give 16 + 24 + 12 = 52.
        /// </summary>
        public double GetSurfaceArea()
        {
            double surface;
            if (K == 6)
            {
                double width = (Distances[3] - Distances[0]);
                double length = (Distances[4] - Distances[1]);
                double height = (Distances[5] - Distances[2]);
                surface = 2 * width * height + 2 * length * height + 2 * width * length;
            }
            else
            {
            
                // For any K other than 6, the maxima are read at 5, 6 and 7 (the K = 10 layout).
                // The result is then the surface of the axis-aligned box around the volume, with
                // the diagonal cuts left out.
                double width = Distances[5] - Distances[0];
                double length = Distances[6] - Distances[1];
                double height = (Distances[7] - Distances[2]);
                surface = 2 * width * height + 2 * length * height + 2 * width * length;
            }
            return surface;
        }
        /// <summary>
        /// Returns true as soon as one candidate with the same K strictly contains this volume on
        /// every slab, meaning each of its minima is smaller and each of its maxima is larger.
        /// Touching a face counts as not inside, pairs with different K are never compared, and an
        /// empty list returns false.
        /// </summary>
        internal bool IsCompletelyInsideOf(List<KDop> kdopsToCheck)
        {
            bool flag = false;
            foreach (var item in kdopsToCheck)
            {
                for (int i = 0; i < Distances.Count(); i++)
                {
                    if (K == 6 && item.K == 6)
                    {
                        if (Distances[0] > item.Distances[0] && Distances[1] > item.Distances[1] && Distances[2] > item.Distances[2] && Distances[3] < item.Distances[3] && Distances[4] < item.Distances[4] && Distances[5] < item.Distances[5])
                            return true;
                    }
                    else if (K == 10 && item.K == 10)
                    {
                        // For K = 10, indices 3 and 4 are the diagonal minima and must be larger
                        // than the candidate's, while 8 and 9 are maxima and must be smaller.
                        if (Distances[0] > item.Distances[0] && Distances[1] > item.Distances[1] && Distances[2] > item.Distances[2] && Distances[3] > item.Distances[3] && Distances[4] > item.Distances[4] && Distances[5] < item.Distances[5] && Distances[6] < item.Distances[6] && Distances[7] < item.Distances[7] && Distances[8] < item.Distances[8] && Distances[9] < item.Distances[9])
                            return true;
                    }
                }
            }
            return flag;
        }
        /// <summary>
        /// For K = 6, returns the product of the three extents; for example, 2·3·4 = 24. Any other
        /// K takes the area of the bottom cap of the Get10DopAsPolygon prism times the Z extent.
        /// Any exception yields 0, including the null Distances left by an empty triangle list.
        /// </summary>
        public double GetVolume()
        {
            double vol;
            try
            {
                if (K == 6)
                {
                    vol = (Distances[K / 2] - Distances[0]) * (Distances[K / 2 + 1] - Distances[1]) * (Distances[K / 2 + 2] - Distances[2]);
                }
                else
                {
                    var baseArea = Area(Get10DopAsPolygon().Last().vertexArray);
                    var height = Distances[K / 2 + 2] - Distances[2];
                    vol = baseArea * height;
                }
            }
            catch { vol = 0; }
            return vol;
        }
        /// <summary>
        /// Dispatches on K; any K other than 6 or 10 yields an empty list.
        /// </summary>
        public List<Polygon> GetKDopAsPolygons()
        {
            if (this.K == 6)
                return this.Get6DopAsPolygons();
            else if (K == 10)
                return this.Get10DopAsPolygon();
            else
                return new List<Polygon>();
        }
        /// <summary>
        /// Builds six quads in the order minX, maxX, minY, maxY, minZ, maxZ, reading the K = 6
        /// layout. Each winding is checked against the normal that FindNormalFromVertices derives.
        /// If that normal points into the box, the quad is reversed and its normal recomputed, so
        /// every face ends up facing outward.
        /// </summary>
        public List<Polygon> Get6DopAsPolygons()
        {
            List<Polygon> polygonList = new List<Polygon>();
            Polygon p1 = new Polygon();
            var vertex1 = new XYZ(Distances[0], Distances[1], Distances[2]);
            var vertex2 = new XYZ(Distances[0], Distances[1], Distances[5]);
            var vertex3 = new XYZ(Distances[0], Distances[4], Distances[5]);
            var vertex4 = new XYZ(Distances[0], Distances[4], Distances[2]);
            List<XYZ> vertexList = new List<XYZ>();
            vertexList.Add(vertex1);
            vertexList.Add(vertex2);
            vertexList.Add(vertex3);
            vertexList.Add(vertex4);
            p1.vertexArray = vertexList.ToArray();
            p1.normal = XYZ.FindNormalFromVertices(p1.vertexArray);
            // The minX face must face −X, so it is reversed when its normal comes out +X.
            if (p1.normal.IsAlmostEqualTo(XYZ.BasisX))
            {
                Array.Reverse(p1.vertexArray);
                p1.normal = XYZ.FindNormalFromVertices(p1.vertexArray);
            }

            Polygon p2 = new Polygon();
            vertex1 = new XYZ(Distances[3], Distances[4], Distances[2]);
            vertex2 = new XYZ(Distances[3], Distances[4], Distances[5]);
            vertex3 = new XYZ(Distances[3], Distances[1], Distances[5]);
            vertex4 = new XYZ(Distances[3], Distances[1], Distances[2]);
            vertexList = new List<XYZ>();
            vertexList.Add(vertex1);
            vertexList.Add(vertex2);
            vertexList.Add(vertex3);
            vertexList.Add(vertex4);
            p2.vertexArray = vertexList.ToArray();
            p2.normal = XYZ.FindNormalFromVertices(p2.vertexArray);
            // The maxX face must face +X, so it is reversed when its normal comes out −X.
            if (p2.normal.IsAlmostEqualTo(-XYZ.BasisX))
            {
                Array.Reverse(p2.vertexArray);
                p2.normal = XYZ.FindNormalFromVertices(p2.vertexArray);
            }

            Polygon p3 = new Polygon();
            vertex1 = new XYZ(Distances[3], Distances[1], Distances[2]);
            vertex2 = new XYZ(Distances[3], Distances[1], Distances[5]);
            vertex3 = new XYZ(Distances[0], Distances[1], Distances[5]);
            vertex4 = new XYZ(Distances[0], Distances[1], Distances[2]);
            vertexList = new List<XYZ>();
            vertexList.Add(vertex1);
            vertexList.Add(vertex2);
            vertexList.Add(vertex3);
            vertexList.Add(vertex4);
            p3.vertexArray = vertexList.ToArray();
            p3.normal = XYZ.FindNormalFromVertices(p3.vertexArray);
            // The minY face is reversed off +Y, and the maxY face at 525 off −Y.
            if (p3.normal.IsAlmostEqualTo(XYZ.BasisY))
            {
                Array.Reverse(p3.vertexArray);
                p3.normal = XYZ.FindNormalFromVertices(p3.vertexArray);
            }
            Polygon p4 = new Polygon();
            vertex1 = new XYZ(Distances[0], Distances[4], Distances[2]);
            vertex2 = new XYZ(Distances[0], Distances[4], Distances[5]);
            vertex3 = new XYZ(Distances[3], Distances[4], Distances[5]);
            vertex4 = new XYZ(Distances[3], Distances[4], Distances[2]);
            vertexList = new List<XYZ>();
            vertexList.Add(vertex1);
            vertexList.Add(vertex2);
            vertexList.Add(vertex3);
            vertexList.Add(vertex4);
            p4.vertexArray = vertexList.ToArray();
            p4.normal = XYZ.FindNormalFromVertices(p4.vertexArray);
            if (p4.normal.IsAlmostEqualTo(-XYZ.BasisY))
            {
                Array.Reverse(p4.vertexArray);
                p4.normal = XYZ.FindNormalFromVertices(p4.vertexArray);
            }

            Polygon p5 = new Polygon();
            vertex1 = new XYZ(Distances[0], Distances[1], Distances[2]);
            vertex2 = new XYZ(Distances[0], Distances[4], Distances[2]);
            vertex3 = new XYZ(Distances[3], Distances[4], Distances[2]);
            vertex4 = new XYZ(Distances[3], Distances[1], Distances[2]);
            vertexList = new List<XYZ>();
            vertexList.Add(vertex1);
            vertexList.Add(vertex2);
            vertexList.Add(vertex3);
            vertexList.Add(vertex4);
            p5.vertexArray = vertexList.ToArray();
            p5.normal = XYZ.FindNormalFromVertices(p5.vertexArray);
            // The minZ face is reversed off +Z, and the maxZ face below off −Z.
            if (p5.normal.IsAlmostEqualTo(XYZ.BasisZ))
            {
                Array.Reverse(p5.vertexArray);
                p5.normal = XYZ.FindNormalFromVertices(p5.vertexArray);
            }

            Polygon p6 = new Polygon();
            vertex1 = new XYZ(Distances[3], Distances[1], Distances[5]);
            vertex2 = new XYZ(Distances[3], Distances[4], Distances[5]);
            vertex3 = new XYZ(Distances[0], Distances[4], Distances[5]);
            vertex4 = new XYZ(Distances[0], Distances[1], Distances[5]);
            vertexList = new List<XYZ>();
            vertexList.Add(vertex1);
            vertexList.Add(vertex2);
            vertexList.Add(vertex3);
            vertexList.Add(vertex4);
            p6.vertexArray = vertexList.ToArray();
            p6.normal = XYZ.FindNormalFromVertices(p6.vertexArray);
            if (p6.normal.IsAlmostEqualTo(-XYZ.BasisZ))
            {
                Array.Reverse(p6.vertexArray);
                p6.normal = XYZ.FindNormalFromVertices(p6.vertexArray);
            }
            polygonList.Add(p1);
            polygonList.Add(p2);
            polygonList.Add(p3);
            polygonList.Add(p4);
            polygonList.Add(p5);
            polygonList.Add(p6);
            return polygonList;
        }
        /// <summary>
        /// Tries whole-degree rotations about axis (the WPF Quaternion constructor takes degrees)
        /// and keeps the one whose rotated triangles give the smallest 6-DOP volume. Only strict
        /// improvements count, so ties go to the earliest angle. Every array must have at least
        /// three points, because tri[0], tri[1] and tri[2] are read. The winning angle is replaced
        /// by a zero rotation when no angle beats the unrotated volume, or when rotation lowers the
        /// count of axis-facing triangles.
        /// </summary>
        public Quaternion findRotationalTransformedDegree(List<XYZ[]> triList, Vector3D axis)
        {
            double currentVolume;
            Matrix3D tempTransform;
            // The baseline is the unrotated volume; new KDop(triList) uses the default k = 6.
            KDop kDop = new KDop(triList);
            currentVolume = kDop.GetVolume();
            double minDeg = 0;
            Quaternion rotation = new Quaternion(axis, 0);
            List<XYZ[]> modifiedTriList = new List<XYZ[]>();
            // The search covers whole degrees from -44 to 45. Turning a box 90 degrees brings it
            // back to an equal box, so this range covers every distinct angle.
            for (double deg = -44; deg <= 45; deg = deg + 1)
            {
                // A fresh identity matrix for each angle keeps the rotations from accumulating.
                tempTransform = new Matrix3D();
                tempTransform.Rotate(new Quaternion(axis, deg));
                // Each triangle's first three points pass through a WPF Point3D and are turned
                // back into XYZ.
                List<XYZ[]> rotatedTriList = triList.Select(tri => new XYZ[] { new XYZ(tempTransform.Transform(new System.Windows.Media.Media3D.Point3D(tri[0].X, tri[0].Y, tri[0].Z))),
                                                                      new XYZ(tempTransform.Transform(new System.Windows.Media.Media3D.Point3D(tri[1].X, tri[1].Y, tri[1].Z))),
                                                                      new XYZ(tempTransform.Transform(new System.Windows.Media.Media3D.Point3D(tri[2].X, tri[2].Y, tri[2].Z)))}).ToList();
                KDop rotatedKDop = new KDop(rotatedTriList);
                double tempVolume = rotatedKDop.GetVolume();
                if (tempVolume < currentVolume)
                {
                    currentVolume = tempVolume;
                    minDeg = deg;
                    modifiedTriList = rotatedTriList;
                }
            }

            rotation = new System.Windows.Media.Media3D.Quaternion(axis, minDeg);
            // Counts triangles with area over 0.0001 whose normal lies within 0.01 of any of the
            // six axis directions. The same count is taken after the best rotation.
            int count = triList.Where(tri => Area(tri) > 0.0001).
                Select(tri => XYZ.FindNormalFromVertices(tri)).
                Where(v => v.IsAlmostEqualTo(XYZ.BasisX, 0.01) || v.IsAlmostEqualTo(XYZ.BasisY, 0.01) || v.IsAlmostEqualTo(XYZ.BasisZ, 0.01) || v.IsAlmostEqualTo(-XYZ.BasisX, 0.01) || v.IsAlmostEqualTo(-XYZ.BasisY, 0.01) || v.IsAlmostEqualTo(-XYZ.BasisZ, 0.01)).Count();
            // Example: if the originals have 12 axis-facing triangles and the best rotation leaves
            // 8, then 8 < 12 and the zero rotation is returned. When minDeg is 0, modifiedTriList
            // is still empty, and the minDeg test returns zero regardless.
            if (modifiedTriList.Where(tri => Area(tri) > 0.0001).
                Select(tri => XYZ.FindNormalFromVertices(tri)).
                Where(v => v.IsAlmostEqualTo(XYZ.BasisX, 0.01) || v.IsAlmostEqualTo(XYZ.BasisY, 0.01) || v.IsAlmostEqualTo(XYZ.BasisZ, 0.01) || v.IsAlmostEqualTo(-XYZ.BasisX, 0.01) || v.IsAlmostEqualTo(-XYZ.BasisY, 0.01) || v.IsAlmostEqualTo(-XYZ.BasisZ, 0.01)).Count() < count
                || minDeg == 0)
                rotation = new System.Windows.Media.Media3D.Quaternion(axis, 0);
            return rotation;
        }

        /// <summary>
        /// Measures the area of a planar polygon in 3D. It projects onto the coordinate plane that
        /// drops the axis where the unit normal is largest, sums x_i(y_{i+1} − y_{i−1}) over the
        /// projection to get twice the signed projected area, and then divides by that normal
        /// component to undo the projection's shrinkage. Returns 0 for fewer than three points or a
        /// NaN normal. The sign is dropped, so the winding does not matter.
        /// </summary>
        public static double Area(XYZ[] vertexArray)
        {
            XYZ N = XYZ.FindNormalFromVertices(vertexArray); // Unit normal.
            int n = vertexArray.Count();
            if (n < 3 || double.IsNaN(N.X) || double.IsNaN(N.Y) || double.IsNaN(N.Z)) return 0;

            // The first two vertices are appended so that, as i1 runs from 1 to n, i2 = i1+1 and
            // i3 = i1−1 stay in range. At i1 = n this gives vertex 0 with its neighbours vertex 1
            // and vertex n−1.
            List<XYZ> vertexList = new List<XYZ>(vertexArray);
            vertexList.Add(vertexArray[0]);
            vertexList.Add(vertexArray[1]);
            double totalArea = 0;
            double AbsX = N.X > 0 ? N.X : -N.X, AbsY = N.Y > 0 ? N.Y : -N.Y, AbsZ = N.Z > 0 ? N.Z : -N.Z;
            int coord = 3; /* coordinate to ignore: 1=x, 2=y, 3=z */
            // Ties go to the later axis: equal X and Z components keep Z, and equal X and Y move
            // on to the Y-versus-Z test.
            if (AbsX > AbsY)
            {
                if (AbsX > AbsZ) coord = 1;
            }
            else if (AbsY > AbsZ)
            {
                coord = 2;    /* ignore y-coord */
            }
            /* compute area of the 2D projection */
            int i1, i2, i3;
            // Example: the unit square (0,0,0), (1,0,0), (1,1,0), (0,1,0) drops Z, and its terms
            // 1, 1, 0, 0 sum to 2.
            for (i1 = 1, i2 = 2, i3 = 0; i1 <= n; i1++, i2++, i3++)
            {
                switch (coord)
                {
                    case 1:
                        totalArea += (vertexList[i1].Y * (vertexList[i2].Z - vertexList[i3].Z));
                        continue;
                    case 2:
                        totalArea += (vertexList[i1].X * (vertexList[i2].Z - vertexList[i3].Z));
                        continue;
                    case 3:
                        totalArea += (vertexList[i1].X * (vertexList[i2].Y - vertexList[i3].Y));
                        continue; // ignore z - coord
                }
            }

            /* scale to get area before projection */
            double length = Math.Sqrt(AbsX * AbsX + AbsY * AbsY + AbsZ * AbsZ);
            // length is 1 for a unit normal. Dividing by twice the dropped component halves the
            // doubled sum and rescales it, so the square example gives 2·1/(2·1) = 1.
            switch (coord)
            {
                case 1:
                    totalArea *= length / (2 * AbsX);
                    break;
                case 2:
                    totalArea *= length / (2 * AbsY);
                    break;
                case 3:
                    totalArea *= length / (2 * AbsZ);
                    break;
            }
            return Math.Abs(totalArea);
        }
    }
    /// <summary>
    /// Stores a plane as a normal and a point on it. SignedDistanceTo returns n·(P − Origin), which
    /// is positive on the side the normal points to and is a true distance only when Normal has
    /// unit length.
    /// </summary>
    public class PlaneOld
    {
        public XYZ Normal;
        public XYZ Origin;
        public PlaneOld(XYZ norm, XYZ orig)
        {
            Normal = norm;
            Origin = orig;
        }
        public double SignedDistanceTo(XYZ Point)
        {
            XYZ Vec = Point - Origin;
            return Normal.DotProduct(Vec);
        }
    }
    /// <summary>
    /// Stores a plane as a normal and a scalar offset D, exactly as passed, with no normalisation.
    /// </summary>
    public class Plane
    {
        public XYZ Normal;
        public double D;
        public Plane(XYZ norm, double d)
        {
            Normal = norm;
            D = d;
        }
    }
}
