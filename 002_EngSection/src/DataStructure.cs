/*
 * Holds the geometry and record types that the sectioning code reads, clips and writes: an ARGB
 * colour with a value comparer, a plane given by a normal and a constant, a solid whose faces are
 * kept in groups, and a polygon with its vertex ring and surface values. Polygon carries the
 * geometry helpers the clipper relies on: its plane constant, a normal computed from its vertices,
 * a bounding-box centre, a vertex-proximity test, winding reversal and area. Area reads the stored
 * normal field rather than the vertices' own normal, so that field must be set (for example from
 * findNormal) before Area is called; findNormal reads only the vertices.
 */
using System.Collections.Generic;
using System.Windows.Media.Media3D;
using System;
using System.Linq;

namespace Eng_Section
{
    /// <summary>
    /// Four byte channels; the three-argument and empty constructors both set alpha to 0.
    /// </summary>
    public class Color
    {
        public byte A;
        public byte R;
        public byte G;
        public byte B;

        public Color(byte a, byte r, byte g, byte b)
        {
            this.A = a;
            this.R = r;
            this.G = g;
            this.B = b;
        }

        public Color(byte r, byte g, byte b)
        {
            this.A = 0;
            this.R = r;
            this.G = g;
            this.B = b;
        }

        public Color()
        {
            this.A = 0;
            this.R = 0;
            this.G = 0;
            this.B = 0;
        }
    }

    /// <summary>
    /// Compares colours by value, channel by channel. Equals returns false whenever either argument
    /// is null, including when both are. GetHashCode adds the four channels, so equal colours
    /// always hash alike, and colours whose channels have the same sum, such as (0,1,0,0) and
    /// (0,0,1,0), share a hash as well.
    /// </summary>
    public class MyColorComparer : IEqualityComparer<Color>
    {
        public bool Equals(Color c1, Color c2)
        {
            if (c1 == null || c2 == null)
                return false;
            else
                return c1.A == c2.A && c1.R == c2.R && c1.G == c2.G && c1.B == c2.B;
        }
        public int GetHashCode(Color obj)
        {
            return obj.A.GetHashCode() + obj.R.GetHashCode() + obj.G.GetHashCode() + obj.B.GetHashCode();
        }
    }

    /// <summary>
    /// A plane in the form Normal·p + D = 0; the clipper keeps points where Normal·p + D lies above
    /// a small negative tolerance.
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

    /// <summary>
    /// The reader and the clipper store faces in group_faces, one list per group, and keep the
    /// groups in file order.
    /// </summary>
    public class SolidStruct
    {
        public int id;
        public string name;
        public List<Polygon> faces;
        public List<List<Polygon>> group_faces;
        public int layer;
        public int color;
        public StatusField statusFlag;
        public KDopType kDopType;
        public Matrix3D transformToOrigin;
        public SolidStruct()
        {
            faces = new List<Polygon>();
            group_faces = new List<List<Polygon>>();
        }
        /// <summary>
        /// Copies the scalar fields and the transform (Matrix3D is a struct, so it is copied by
        /// value) but leaves faces and group_faces empty; PerformSectioning then adds one clipped
        /// list per source group.
        /// </summary>
        public SolidStruct(SolidStruct copy)
        {
            group_faces = new List<List<Polygon>>();
            faces = new List<Polygon>();
            id = copy.id;
            name = copy.name;
            layer = copy.layer;
            color = copy.color;
            statusFlag = copy.statusFlag;
            kDopType = copy.kDopType;
            transformToOrigin = copy.transformToOrigin;
        }
    }

    /// <summary>
    /// vertexArray is an ordered ring whose last vertex joins back to the first; that order sets
    /// the direction findNormal returns.
    /// </summary>
    public class Polygon
    {
        public XYZ[] vertexArray;
        public XYZ normal;
        public int color;
        public float transmittance;
        public float reflectance;
        public bool flag;
        public int id;
        public StatusField statusFlag;
        public Polygon()
        {
            vertexArray = null;
            normal = new XYZ();
            color = 0;
            transmittance = 0;
            flag = false;
            statusFlag = StatusField.Section_NoChange;
            id = 0;
        }
        /// <summary>
        /// vertexArray is copied as a reference, so the copy shares the same array with the source
        /// until one of them is given a new array, as Flip and the clipper do.
        /// </summary>
        public Polygon(Polygon copy)
        {
            vertexArray = copy.vertexArray;
            normal = copy.normal;
            color = copy.color;
            transmittance = copy.transmittance;
            reflectance = copy.reflectance;
            flag = copy.flag;
            statusFlag = copy.statusFlag;
            id = copy.id;
        }
        public Polygon(XYZ[] vertexArray, XYZ normal, int faceColor, float faceTransmittance, float reflectance, int id = 0, StatusField flag = StatusField.Section_NoChange)
        {
            this.vertexArray = vertexArray;
            this.normal = normal;
            this.color = faceColor;
            this.transmittance = faceTransmittance;
            this.reflectance = reflectance;
            this.statusFlag = flag;
            this.id = id;
        }

        /// <summary>
        /// Returns d so that normal·p + d = 0 at the first vertex; for example normal (0,0,1) and
        /// first vertex (0,0,5) give d = -5. It needs at least one vertex.
        /// </summary>
        public double GetD()
        {
            return -(this.normal.X * this.vertexArray[0].X + this.normal.Y * this.vertexArray[0].Y + this.normal.Z * this.vertexArray[0].Z);
        }

        /// <summary>
        /// Find normal vector of the polygon. Direction decided by the right-hand screw rule.
        /// </summary>
        /// <returns></returns>
        /// The above algorithm is called "Newell's Method"
        /// 
        /// Method: Project the polygon onto the three axis-aligned planes:
        ///         yz, zx, xy plane. Take for yz as an example, we will find 
        ///         the edges from vertexA to vertexB, and normal vector x 
        ///         component is the area of the polygon in the yz plane, and
        ///         sign indicates whether the polygon is facing towards +x 
        ///         or -x direction along the axis.
        ///         
        ///         This is the reason for getting the x component of the 
        ///         normal vector:
        ///         
        ///             (z1 + z2)(y1 - y2)
        ///             
        public XYZ findNormal()
        {
            double x = 0;
            double y = 0;
            double z = 0;
            int vertexCount = this.vertexArray.Length;

            for (int i =0; i < vertexCount; i++)
            {
                // The modulo joins the last vertex back to the first. For the square (0,0,0),
                // (1,0,0), (1,1,0), (0,1,0) the x and y sums are 0 and the z sum is 0+0+2+0 = 2,
                // twice the area, so the normalized result is (0,0,1).
                x += (this.vertexArray[i].Z + this.vertexArray[(1+i)% vertexCount].Z) * (this.vertexArray[i].Y - this.vertexArray[(1+i) % vertexCount].Y);
                y += (this.vertexArray[i].X + this.vertexArray[(1+i) % vertexCount].X) * (this.vertexArray[i].Z - this.vertexArray[(1 + i) % vertexCount].Z);
                z += (this.vertexArray[i].Y + this.vertexArray[(1+i) % vertexCount].Y) * (this.vertexArray[i].X - this.vertexArray[(1+i) % vertexCount].X);
            }
            XYZ resultVector = new XYZ(x, y, z);
            return resultVector.Normalize();
        }

        public XYZ CenterXYZ()
        {
            // Takes the centre of the axis-aligned bounding box, not the vertex average: (0,0,0),
            // (2,0,0), (0,4,0) give (1,2,0), where the average would be about (0.67,1.33,0). An
            // empty vertex array makes Max throw.
            List<double> x = new List<double>();
            List<double> y = new List<double>();
            List<double> z = new List<double>();
            for (int i =0; i < this.vertexArray.Count(); i++)
            {
                x.Add(vertexArray[i].X);
                y.Add(vertexArray[i].Y);
                z.Add(vertexArray[i].Z);
            }
            return new XYZ((x.Max() + x.Min())/2,(y.Max() + y.Min()) / 2, (z.Max() + z.Min()) / 2);
        }

        /// <summary>
        /// Only checks whether some vertex lies within 0.01 of pt; a point inside the face but away
        /// from every vertex returns false.
        /// </summary>
        public bool Contains(XYZ pt)
        {
            for (int i = 0; i < this.vertexArray.Count(); i++)
            {
                if (vertexArray[i].DistanceTo(pt) < 0.01)
                {
                    return true;
                }
            }
            return false;
        }


        public void Flip()
        {
            int vertexCount = this.vertexArray.Count();
            XYZ[] newPolygonVertices = new XYZ[vertexCount];
            for (int i = 0; i < vertexCount; i++)
            {
                // Index works out to vertexCount-1-i, which reverses the winding. The normal field is
                // left as it was.
                newPolygonVertices[i] = this.vertexArray[vertexCount + 1 - i - 2];
            }
            // Assigning a new array rather than reversing in place leaves polygons that share the
            // old array through the copy constructor unchanged.
            this.vertexArray = newPolygonVertices;
        }

        public double Area()
        {
            int vertexCount = this.vertexArray.Count();
            if (vertexCount < 3)
            {
                return 0.0;
            }

            // Fewer than three vertices return 0 above. Appending the first two vertices lets i-1
            // and i+1 be read without a modulo, so each original vertex is visited once as i.
            List<XYZ> newVertexArray = new List<XYZ>(this.vertexArray);
            newVertexArray.Add(vertexArray[0]);
            newVertexArray.Add(vertexArray[1]);

            // The loop sums x_i·(y_(i+1) - y_(i-1)) in the chosen plane, which is twice the signed
            // projected area; for the unit square in the xy plane it adds 1 + 1 + 0 + 0 = 2.
            double area = 0.0;
            double normalizedMag;
            double absX = this.normal.X > 0 ? this.normal.X : -this.normal.X;
            double absY = this.normal.Y > 0 ? this.normal.Y : -this.normal.Y;
            double absZ = this.normal.Z > 0 ? this.normal.Z : -this.normal.Z;
            // The projection drops the axis of the largest normal component, which keeps the
            // projected area largest and that component non-zero for a valid normal.
            int coord = 3; // (x, y) default coordinate
            if (absX > absY)
            {
                if(absX > absZ)
                {
                    coord = 1; // (y, z)
                }
            }
            else if (absY > absZ)
            {
                coord = 2; // (z, x)
            }

            // Note this only work on a planar polygon
            for (int i = 1, j = 2, k = 0; i <= vertexCount; i++, j++, k++)
            {
                switch (coord)
                {
                    case 1:
                        area += (newVertexArray[i].Y * (newVertexArray[j].Z - newVertexArray[k].Z));
                        break;
                    case 2:
                        area += (newVertexArray[i].X * (newVertexArray[j].Z - newVertexArray[k].Z));
                        break;
                    case 3:
                        area += (newVertexArray[i].X * (newVertexArray[j].Y - newVertexArray[k].Y));
                        break;
                }
            }
            // Dividing by 2 and by the dropped component's share of the normal's length,
            // |n|/|n_c|, turns the projected area back into the area in the polygon's own plane: a
            // face tilted 30° from the xy plane has a z share of about 0.866, so a projected area
            // of 1 becomes about 1.155; the unit square gives 2·1/2 = 1.
            normalizedMag = Math.Sqrt(absX * absX + absY * absY + absZ * absZ);

            switch (coord)
            {
                case 1:
                    area *= (normalizedMag / (2 * absX));
                    break;
                case 2:
                    area *= (normalizedMag / (2 * absY));
                    break;
                case 3:
                    area *= (normalizedMag / (2 * absZ));
                    break;
            }
            return Math.Abs(area);
        }

        /// <summary>
        /// Counts two polygons as matching when their bounding-box centres agree within 0.001;
        /// vertex count, order and shape are not compared.
        /// </summary>
        public bool IsKindaEqual(Polygon other)
        {
            bool flag = false;
            XYZ thisCenter = this.CenterXYZ();
            XYZ thatCenter = other.CenterXYZ();

            if (thatCenter.IsAlmostEqualTo(thisCenter, 0.001))
            {
                flag = true;
            }
            return flag;
        }

    }
}
