/*
 * Holds a planar face as an ordered vertex array with a stored normal and surface attributes, and
 * derives plane, normal, center, area and match tests from them. The stored normal comes from the
 * constructors and is read by GetD and Area. findNormal recomputes a normal from the vertex order
 * without storing it. Flip reverses that order but leaves the stored normal unchanged.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Media.Media3D;

namespace Eng_KDop
{
    public class Polygon
    {
        /// <summary>
        /// Vertex order sets the sign of findNormal's result, and Area returns 0 for fewer than
        /// three vertices.
        /// </summary>
        public XYZ[] vertexArray;
        public XYZ normal;
        public int color;
        public float transmittance;
        public float reflectance;
        public bool flag;
        public int id;
        public StatusField statusFlag;
        /// <summary>
        /// Set to -1 by the default and full constructors; both copy constructors carry it over.
        /// </summary>
        public int kdopId;

        public Polygon()
        {
            vertexArray = null;
            normal = new XYZ();
            color = 0;
            transmittance = 0;
            flag = false;
            statusFlag = StatusField.Section_NoChange;
            id = 0;
            kdopId = -1;
        }
        public Polygon(Polygon copy)
        {
            // ToArray gives the copy its own array, so writing an element of one polygon's
            // vertexArray does not replace the other's.
            vertexArray = copy.vertexArray.ToArray();
            normal = copy.normal;
            color = copy.color;
            transmittance = copy.transmittance;
            reflectance = copy.reflectance;
            flag = copy.flag;
            statusFlag = copy.statusFlag;
            id = copy.id;
            kdopId = copy.kdopId;
        }

        public Polygon(XYZ[] vertexArray, XYZ normal, int faceColor, float faceTransmittance, float reflectance, int id = 0, StatusField flag = StatusField.Section_NoChange)
        {
            // Keeps the caller's array itself rather than a copy.
            this.vertexArray = vertexArray;
            this.normal = normal;
            this.color = faceColor;
            this.transmittance = faceTransmittance;
            this.reflectance = reflectance;
            this.statusFlag = flag;
            this.id = id;
            this.kdopId = -1;
        }

        public Polygon(Polygon copy, XYZ[] vertexList)
        {
            vertexArray = vertexList;
            normal = copy.normal;
            color = copy.color;
            transmittance = copy.transmittance;
            reflectance = copy.reflectance;
            flag = copy.flag;
            statusFlag = copy.statusFlag;
            id = copy.id;
            kdopId = copy.kdopId;
        }
        /// <summary>
        /// Uses only the first vertex; for normal (0,0,1) and vertexArray[0] = (5,2,3), D = -3.
        /// </summary>
        public double GetD()
        {
            //ABCD평면의방정식 : Ax + By + Cz + D = 0
            return -(normal.X * vertexArray[0].X + normal.Y * vertexArray[0].Y + normal.Z * vertexArray[0].Z);
        }
        /// <summary>
        /// Newell's method: each edge, wrapping from the last vertex to the first, adds to the sum,
        /// so counterclockwise (0,0,0),(1,0,0),(1,1,0),(0,1,0) gives newZ = 2 and normalizes to
        /// (0,0,1).
        /// </summary>
        public XYZ findNormal()
        {
            double newX = 0, newY = 0, newZ = 0;
            int size = vertexArray.Length;

            for (int i = 0; i < size; i++)
            {
                newX += (vertexArray[i].Z + vertexArray[(1 + i) % size].Z) * (vertexArray[i].Y - vertexArray[(1 + i) % size].Y);
                newY += (vertexArray[i].X + vertexArray[(1 + i) % size].X) * (vertexArray[i].Z - vertexArray[(1 + i) % size].Z);
                newZ += (vertexArray[i].Y + vertexArray[(1 + i) % size].Y) * (vertexArray[i].X - vertexArray[(1 + i) % size].X);
            }

            XYZ newNormal = new XYZ(newX, newY, newZ);
            return newNormal.Normalize();
        }
        /// <summary>
        /// Midpoint of the axis-aligned bounding box, not the vertex average: triangle
        /// (0,0,0),(3,0,0),(0,3,0) gives (1.5,1.5,0), not (1,1,0). An empty vertexArray makes Max
        /// throw.
        /// </summary>
        public XYZ CenterXYZ()
        {
            List<double> xValues = new List<double>();
            List<double> yValues = new List<double>();
            List<double> zValues = new List<double>();
            for (int i = 0; i < vertexArray.Count(); i++)
            {
                xValues.Add(vertexArray[i].X);
                yValues.Add(vertexArray[i].Y);
                zValues.Add(vertexArray[i].Z);
            }
            return new XYZ((xValues.Max() + xValues.Min()) / 2, (yValues.Max() + yValues.Min()) / 2, (zValues.Max() + zValues.Min()) / 2);
        }
        /// <summary>
        /// True only when pt lies within 0.01 of a vertex; points on edges or inside the face
        /// return false.
        /// </summary>
        public bool Contains(XYZ pt)
        {
            for (int i = 0; i < vertexArray.Count(); i++)
            {
                if (vertexArray[i].DistanceTo(pt) < 0.01) { return true; }
            }
            return false;
        }
        public void Flip()
        {
            int vertexLen = vertexArray.Count();
            XYZ[] rst = new XYZ[vertexLen];
            for (int i = 0; i < vertexLen; i++)
            {
                // The index reduces to vertexLen - 1 - i, so with four vertices rst[0] = v[3] and
                // rst[3] = v[0].
                rst[i] = vertexArray[vertexLen + 1 - i - 2];
            }
            vertexArray = rst;
        }
        /// <summary>
        /// Projects the face onto the plane of its two minor normal axes, sums shoelace terms, then
        /// rescales to the true 3D area.
        /// </summary>
        public double Area()
        {
            int len = vertexArray.Length;
            if (len < 3) return 0;

            List<XYZ> temp = new List<XYZ>(vertexArray);
            // Appending the first two vertices lets temp[j] reach index len + 1 at the last step
            // without wrapping.
            temp.Add(vertexArray[0]);
            temp.Add(vertexArray[1]);

            // help variable( to 3D)
            double rst = 0.0;
            double h;

            // Projection (A, B, C)
            double A = normal.X > 0 ? normal.X : -normal.X;
            double B = normal.Y > 0 ? normal.Y : -normal.Y;
            double C = normal.Z > 0 ? normal.Z : -normal.Z;

            // select normal direction to projection
            int coord = 3;
            // coord 1 drops X, 2 drops Y, 3 drops Z; on ties the later axis wins, so |normal| =
            // (1,1,0) selects coord 2.
            if (A > B) { if (A > C) { coord = 1; } }
            else if (B > C) { coord = 2; }

            // k, i and j are the previous, current and next vertices, so each term is x_i times
            // (y_next - y_prev).
            int i = 1, j = 2, k = 0;
            for (; i <= len; ++i, ++j, ++k)
            {
                switch (coord)
                {
                    case 1:
                        rst += temp[i].Y * (temp[j].Z - temp[k].Z);
                        continue;
                    case 2:
                        rst += temp[i].X * (temp[j].Z - temp[k].Z);
                        continue;
                    case 3:
                        rst += temp[i].X * (temp[j].Y - temp[k].Y);
                        continue;
                }
            }
            //normal normalize
            h = Math.Sqrt(A * A + B * B + C * C);
            // Dividing by the dropped component over the normal's length undoes the projection and
            // halves the shoelace sum; for the unit square with normal (0,0,1) the sum 2 becomes
            // area 1.
            switch (coord)
            {
                case 1:
                    rst *= h / (2.0 * A);
                    break;
                case 2:
                    rst *= h / (2.0 * B);
                    break;
                case 3:
                    rst *= h / (2.0 * C);
                    break;
            }
            return Math.Abs(rst);
        }
        /// <summary>
        /// Compares only bounding-box centers within 0.001, so different shapes sharing a center
        /// also count as equal.
        /// </summary>
        public bool IsKindaEqual(Polygon other)
        {
            bool rst = false;
            XYZ thisCenter = this.CenterXYZ();
            if (other.CenterXYZ().IsAlmostEqualTo(thisCenter, 0.001))
            {
                rst = true;
            }
            return rst;
        }
    }
}
