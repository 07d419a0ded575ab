/*
 * Wraps WPF's Vector3D as a reference-type point or vector with arithmetic, tolerance comparisons,
 * polygon normal and area routines, and a comparer that groups normals regardless of sign.
 * Arithmetic methods and operators return new XYZ objects, while the X, Y and Z setters change the
 * instance in place. FindNormalFromVertices serves both FindVerticesArea here and the ray test in
 * Ray.
 */
using System;
using System.Collections.Generic;
using System.Windows.Media.Media3D;

namespace Eng_KDop
{
    public class XYZ
    {
        /// <summary>
        /// A field rather than a property, so the setters below can change the struct's components
        /// in place.
        /// </summary>
        public Vector3D Point;
        public XYZ()
        {
            this.Point = new Vector3D();
        }

        public XYZ(double x, double y, double z)
        {
            this.Point = new Vector3D(x, y, z);
        }

        /// <summary>
        /// Vector3D is a struct, so later changes to source do not reach this instance.
        /// </summary>
        public XYZ(Vector3D source)
        {
            this.Point = source;
        }

        public XYZ(Point3D source)
        {
            this.Point = new Vector3D(source.X, source.Y, source.Z);
        }

        public XYZ(XYZ source)
        {
            this.Point = new Vector3D(source.X, source.Y, source.Z);
        }

        public override int GetHashCode()
        {
            return this.Point.GetHashCode();
        }

        public double X
        {
            get
            {
                return Point.X;
            }
            set
            {
                Point.X = value;
            }
        }

        public double Y
        {
            get
            {
                return Point.Y;
            }
            set
            {
                Point.Y = value;
            }
        }

        public double Z
        {
            get
            {
                return Point.Z;
            }
            set
            {
                Point.Z = value;
            }
        }

        public static XYZ BasisX
        {
            get { return new XYZ(1, 0, 0); }
        }

        public static XYZ BasisY
        {
            get { return new XYZ(0, 1, 0); }
        }

        public static XYZ BasisZ
        {
            get { return new XYZ(0, 0, 1); }
        }

        public static XYZ Zero
        {
            get { return new XYZ(0, 0, 0); }
        }

        public XYZ Add(XYZ source)
        {
            return new XYZ(Vector3D.Add(this.Point, source.Point));
        }

        public XYZ Subtract(XYZ source)
        {
            return new XYZ(Vector3D.Subtract(this.Point, source.Point));
        }

        public XYZ Multiply(double value)
        {
            return new XYZ(Vector3D.Multiply(value, this.Point));
        }

        public XYZ Divide(double value)
        {
            return new XYZ(Vector3D.Divide(this.Point, value));
        }

        public double DotProduct(XYZ source)
        {
            return Vector3D.DotProduct(this.Point, source.Point);
        }

        public XYZ CrossProduct(XYZ source)
        {
            return new XYZ(Vector3D.CrossProduct(this.Point, source.Point));
        }

        /// <summary>
        /// Works on a struct copy, so this instance is unchanged.
        /// </summary>
        public XYZ Negate()
        {
            Vector3D point = this.Point;
            point.Negate();
            return new XYZ(point);
        }

        public XYZ Normalize()
        {
            // Normalizing a zero vector yields NaN components, which callers such as
            // FindVerticesArea test for.
            Vector3D point = this.Point;
            point.Normalize();
            return new XYZ(point);
        }

        /// <summary>
        /// Projects the polygon onto the coordinate plane where its normal is largest, sums
        /// x_i(y_{i+1} - y_{i-1}) there, and rescales by |n|/(2|n_c|) to undo the projection.
        /// Example: unit square (0,0),(1,0),(1,1),(0,1) at z=0 gives ct=3, sum 1+1+0+0 = 2, times
        /// 1/2, so area 1.
        /// </summary>
        internal static double FindVerticesArea(XYZ[] vertexArray)
        {
            int len = vertexArray.Length;
            if (len < 3)
            {
                return 0.0;
            }

            List<XYZ> verticesList = new List<XYZ>(vertexArray);

            // Appending the first two vertices lets indices i+1 and i-1 wrap without modulo for i
            // from 1 to len.
            verticesList.Add(vertexArray[0]);
            verticesList.Add(vertexArray[1]);

            double res = 0.0;
            double Xx, Yy, Zz, mod;

            int ct;

            XYZ normal = FindNormalFromVertices(vertexArray);
            // A degenerate polygon has a NaN normal and gets area 0.
            if (double.IsNaN(normal.X) || double.IsNaN(normal.Y) || double.IsNaN(normal.Z)) return 0.0;

            Xx = (normal.X > 0.0) ? normal.X : -normal.X;
            Yy = (normal.Y > 0.0) ? normal.Y : -normal.Y;
            Zz = (normal.Z > 0.0) ? normal.Z : -normal.Z;

            // Ties fall through to Z: X wins only when strictly larger than both Y and Z.
            ct = 3;
            if (Xx > Yy)
            {
                if (Xx > Zz)
                {
                    ct = 1;
                }
            }
            else if (Yy > Zz)
                ct = 2;

            int i = 1, j = 2, k = 0;

            for (; i <= len; i++, j++, k++)
            {
                switch (ct)
                {
                    case 1:
                        res += (verticesList[i].Y * (verticesList[j].Z - verticesList[k].Z));
                        break;

                    case 2:
                        res += (verticesList[i].X * (verticesList[j].Z - verticesList[k].Z));
                        break;

                    case 3:
                        res += (verticesList[i].X * (verticesList[j].Y - verticesList[k].Y));
                        break;
                }
            }

            mod = Math.Sqrt(Xx * Xx + Yy * Yy + Zz * Zz);

            switch (ct)
            {
                case 1:
                    res *= (mod / (2 * Xx));
                    break;

                case 2:
                    res *= (mod / (2 * Yy));
                    break;

                case 3:
                    res *= (mod / (2 * Zz));
                    break;
            }

            return Math.Abs(res);
        }

        /// <summary>
        /// Exact within 1e-9 in distance; the overload below takes a caller tolerance.
        /// </summary>
        public bool IsAlmostEqualTo(XYZ source)
        {
            if (DistanceTo(source) < 1E-09)
            {
                return true;
            }

            return false;
        }

        public bool IsAlmostEqualTo(XYZ source, double tolerance)
        {
            return DistanceTo(source) < tolerance;
        }

        public bool IsUnitLength()
        {
            if (Math.Abs(Point.Length - 1) < 1E-09)
            {
                return true;
            }

            return false;
        }

        public bool IsZeroLength()
        {
            if (Math.Abs(Point.Length - 0.0) < 1E-09)
            {
                return true;
            }

            return false;
        }

        public double DistanceTo(XYZ source)
        {
            return Math.Abs((Point - source.Point).Length);
        }

        public static XYZ operator +(XYZ left, XYZ right)
        {
            return new XYZ(left.Point + right.Point);
        }

        public static XYZ operator -(XYZ source)
        {
            return source.Negate();
        }

        public static XYZ operator -(XYZ left, XYZ right)
        {
            return left.Subtract(right);
        }

        public static XYZ operator *(double value, XYZ right)
        {
            return right.Multiply(value);
        }

        public static XYZ operator *(XYZ left, double value)
        {
            return left.Multiply(value);
        }

        public static XYZ operator /(XYZ left, double value)
        {
            return left.Divide(value);
        }

        /// <summary>
        /// Newell's method sums each edge's contribution, so it tolerates slightly non-planar
        /// polygons; counter-clockwise vertices seen from +z give (0,0,1), as with the unit square.
        /// Collinear or empty input gives a zero sum and thus NaN after normalizing.
        /// </summary>
        public static XYZ FindNormalFromVertices(XYZ[] vertexArray)
        {
            double Cx = 0.0, Cy = 0.0, Cz = 0.0;

            int ln = vertexArray.Length;

            for (int i = 0; i < ln; i++)
            {
                int j = (1 + i) % ln; //next item in list

                Cx = Cx + (vertexArray[i].Z + vertexArray[j].Z) * (vertexArray[i].Y - vertexArray[j].Y);
                Cy = Cy + (vertexArray[i].X + vertexArray[j].X) * (vertexArray[i].Z - vertexArray[j].Z);
                Cz = Cz + (vertexArray[i].Y + vertexArray[j].Y) * (vertexArray[i].X - vertexArray[j].X);
            }

            XYZ normalVector = new XYZ(Cx,Cy,Cz);

            return normalVector.Normalize();
        }

        public static XYZ ProjectOnto(PlaneOld plane, XYZ p)
        {
            // Moves p along the plane normal by the signed distance that PlaneOld reports.
            double d = plane.SignedDistanceTo(p);
            return p + d * plane.Normal;
        }

        public static XYZ ProjectOnto(Plane plane, XYZ p)
        {
            double d = plane.Normal.DotProduct(p);
            return p + d * plane.Normal;
        }

    }

    /// <summary>
    /// Bundles a transform with a volume and a polygon list as one result value.
    /// </summary>
    public struct MyTransformResult
    {
        public Matrix3D transform;
        public double volume;
        
        public List<Polygon> transformPolygon;
    }

    [System.Diagnostics.CodeAnalysis.SuppressMessage("Sonar Code Smell", "S3925:\"ISerializable\" should be implemented correctly", Justification = "<Pending>")]
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Sonar Code Smell", "S3903:Types should be defined in named namespaces", Justification = "<Pending>")]
    [System.Runtime.InteropServices.Guid("76FD10BE-8403-3427-9507-AC6EB6848263")]
    public class MyNormalComparer : IEqualityComparer<XYZ>
    {
        #region IEqualityComparer<Normal> Members

        /// <summary>
        /// Normals match within 0.05 of each other or of each other's negation, so (0,0,1) and
        /// (0,0,-0.99) are equal; a null on either side gives false.
        /// </summary>
        public bool Equals(XYZ n1, XYZ n2)
        {
            if (n1 == null || n2 == null)
            {
                return false;
            }

            if (n1.IsAlmostEqualTo(n2, 0.05) || n1.IsAlmostEqualTo(-n2, 0.05))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Equals allows 0.05 tolerance and treats n and -n as equal, so all normals share one hash
        /// and grouping is decided by Equals alone.
        /// </summary>
        public int GetHashCode(XYZ obj)
        {
            return 0;
        }

        #endregion IEqualityComparer<Normal> Members
    }


}
