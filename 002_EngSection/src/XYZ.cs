/*
 * Wraps a WPF Vector3D as a 3D point. Its arithmetic methods and operators each return a new XYZ
 * and leave their operands unchanged. Static helpers compute a unit polygon normal from Newell's
 * sums, and a polygon's area by projecting it onto the coordinate plane that the normal faces
 * most. MyNormalComparer groups normals that agree within 0.05 in either direction.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Media.Media3D;

namespace Eng_Section
{
  /// <summary>
  /// used as 3D point
  /// </summary>
  public class XYZ
  {
    public Vector3D Point;

    public XYZ()
    {
      this.Point = new Vector3D();
    }
    public XYZ(double x, double y, double z)
    {
      this.Point = new Vector3D(x, y, z);
    }
    public XYZ(Vector3D source)
    {
      // Vector3D is a struct, so source is copied and the point does not alias the caller's value.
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

    public double X { get { return this.Point.X; } }
    public double Y { get { return this.Point.Y; } }
    public double Z { get { return this.Point.Z; } }
    /// <summary>
    /// Each call builds a fresh instance, so no caller shares a basis or zero point with another.
    /// </summary>
    public static XYZ BasisX { get { return new XYZ(1.0, 0.0, 0.0); } }
    public static XYZ BasisY { get { return new XYZ(0.0, 1.0, 0.0); } }
    public static XYZ BasisZ { get { return new XYZ(0.0, 0.0, 1.0); } }
    public static XYZ Zero { get { return new XYZ(0.0, 0.0, 0.0); } }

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
    public XYZ Negate()
    {
      // Vector3D is a struct, so p is a copy and negating it leaves this point unchanged.
      Vector3D p = this.Point;
      p.Negate();
      return new XYZ(p);
    }
    public XYZ Normalize()
    {
      Vector3D p = this.Point;
      // A zero-length vector normalizes to NaN components, which FindVerticesArea checks for.
      p.Normalize();
      return new XYZ(p);
    }

    /// <summary>
    /// returns the area of a portion of plane = 1/2 * modulus (sum * orientation)
    /// </summary>
    internal static double FindVerticesArea(XYZ[] vertexArray)
    {
      int n = vertexArray.Length;
      if (n < 3) return 0;

      List<XYZ> vArray = new List<XYZ>(vertexArray);
      // Appending the first two vertices lets indices j = i + 1 and k = i + 2 wrap around without
      // modulo.
      vArray.Add(vertexArray[0]); vArray.Add(vertexArray[1]);
      double area = 0.0;
      double modulus, ax, ay, az;
      int coord;
      int j, k;

      var norm = XYZ.FindNormalFromVertices(vertexArray);
      // A NaN normal comes from a polygon whose Newell sums are all zero, such as collinear
      // points, and its area is reported as 0.
      if (double.IsNaN(norm.X) || double.IsNaN(norm.Y) || double.IsNaN(norm.Z)) return 0;
      ax = norm.X > 0 ? norm.X : -norm.X;
      ay = norm.Y > 0 ? norm.Y : -norm.Y;
      az = norm.Z > 0 ? norm.Z : -norm.Z;
      
      /* find the largest coordinate to avoid any possible projection */
      coord = 3;
      // Drops the axis with the largest normal component, so the projection shrinks the polygon
      // least. Ties go to the later axis, for example ax = ay > az picks coord 2.
      if (ax > ay) { if (ax > az) coord = 1; }
      else if (ay > az) coord = 2;

      /* compute area */
      j = 1; k = 2;
      // Sums x_j·(y_k − y_i) over consecutive triples in the projected plane, giving twice the
      // signed projected area. For the unit square (0,0),(1,0),(1,1),(0,1) in the XY plane this is
      // 1 + 1 + 0 + 0 = 2.
      for (int i = 0; i < n; i++ , j++, k++)
      {
        switch (coord)
        {
          case 1:
            area += (vArray[j].Y * (vArray[k].Z - vArray[i].Z));
            break;
          case 2:
            area += vArray[j].X * (vArray[k].Z - vArray[i].Z);
            break;
          case 3:
            area += vArray[j].X * (vArray[k].Y - vArray[i].Y);
            break;
        }
      }

      
      /* scale to get area before projection */
      modulus = System.Math.Sqrt(ax * ax + ay * ay + az * az);
      // Dividing by 2 and by the dropped axis's normal component undoes the projection's
      // shrinking, so the square's 2 becomes 2·1/(2·1) = 1. That component is the largest of a
      // unit vector, at least 1/√3, so it is never zero here.
      switch (coord)
      {
        case 1:
          area *= modulus / (2 * ax);
          break;
        case 2:
          area *= modulus / (2 * ay);
          break;
        case 3:
          area *= modulus / (2 * az);
          break;
      }
      // Abs removes the sign that depends on the winding direction.
      return System.Math.Abs(area);
    }

    public bool IsAlmostEqualTo(XYZ source)
    {
      // Uses a fixed distance tolerance of 1e-9.
      return this.DistanceTo(source) < 0.000000001 ? true : false;
    }
    public bool IsAlmostEqualTo(XYZ source, double tolerance)
    {
      return this.DistanceTo(source) < tolerance;
    }
    public bool IsUnitLength()
    {
      return Math.Abs(this.Point.Length - 1.0) < 0.000000001 ? true : false;
    }
    public bool IsZeroLength()
    {
      return Math.Abs(this.Point.Length - 0.0) < 0.000000001 ? true : false;
    }

    public double DistanceTo(XYZ source)
    {
      return Math.Abs(((this.Point - source.Point).Length));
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
    /// gets the normal from the plane triangles
    /// </summary>
    public static XYZ FindNormalFromVertices(XYZ[] vertexArray)
    {
      double x = 0.0;
      double y = 0.0;
      double z = 0.0;
      int count = vertexArray.Length;

      for (int idx = 0; idx < count; idx++)
      {
        // Newell's sums: each edge adds a term for the polygon's projection onto the YZ, ZX and XY
        // planes, so the sum points along the normal, with handedness set by the vertex order.
        x += ((vertexArray[idx].Z + vertexArray[(1 + idx) % count].Z) * (vertexArray[idx].Y - vertexArray[(1 + idx) % count].Y));
        y += ((vertexArray[idx].X + vertexArray[(1 + idx) % count].X) * (vertexArray[idx].Z - vertexArray[(1 + idx) % count].Z));
        z += ((vertexArray[idx].Y + vertexArray[(1 + idx) % count].Y) * (vertexArray[idx].X - vertexArray[(1 + idx) % count].X));
      }
      XYZ xyz = new XYZ(x, y, z);
      return xyz.Normalize();
    }
  }


  /// <summary>
  /// compares normals, treating opposite directions as equal
  /// </summary>
  public class MyNormalComparer : IEqualityComparer<XYZ>
  {
    public bool Equals(XYZ n1, XYZ n2)
    {
      if (n1 == null || n2 == null)
        return false;
      // Null on either side counts as unequal, even when both are null. Otherwise two normals
      // match if they lie within 0.05 of each other or of opposite directions, so (0,0,1) matches
      // (0,0,-1).
      return n1.IsAlmostEqualTo(n2, 0.05) || n1.IsAlmostEqualTo((-n2), 0.05);
    }
    public int GetHashCode(XYZ obj)
    {
      // Equals allows 0.05 tolerance and treats n and -n as equal, so all normals share one hash
      // and grouping is decided by Equals alone.
      return 0;
    }
  }
}
