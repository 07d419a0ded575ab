/*
 * Clips the triangular faces of solids against a list of planes. PerformClipping handles solids in
 * parallel, turns each face into a Triangle and hands it to ClipTriangleByPlanes, which passes the
 * pieces through ClipFacets once per plane. ClipFacets runs ClipFacet on every piece. ClipFacet
 * keeps the part of a triangle where the negated plane equation is zero or less, as one or two
 * triangles, and ReturnValidTriangles drops slivers from every result. The per-piece status flags
 * then roll up into one status per solid.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Media.Media3D;
using System.Threading.Tasks;
using System.Collections.Concurrent;

namespace Eng_Section
{
  /// <summary>
  /// Used in clipping of Triangles
  /// </summary>
  public class Triangle
  {
    /// <summary>
    /// ClipFacet reads only indices 0 to 2. The constructors store the passed array itself rather
    /// than a copy, so a change to that array is seen through Vertices.
    /// </summary>
    public XYZ[] Vertices; //cyclic order
    public StatusField StatusFlag;

    /// <summary>
    /// The default triangle holds three null vertices, which must be filled before it is clipped.
    /// </summary>
    public Triangle() { Vertices = new XYZ[3]; StatusFlag = StatusField.Section_NoChange; }
    public Triangle(XYZ[] vertices, StatusField flag) { Vertices = vertices; StatusFlag = flag; }
    public Triangle(XYZ[] vertices) { Vertices = vertices; StatusFlag = StatusField.Section_NoChange; }


    #region HELPER METHODS
    /// <summary>
    /// Performs clipping on a given triangle using input planes
    /// Finds A-B, where A is portion of solid inside the half space of planes in planesList
    /// </summary>
    public static List<Triangle> ClipTriangleByPlanes(Triangle tri, List<Plane> PlanesList)
    {
      // Stays null when PlanesList is empty, so an empty list returns null rather than the input
      // triangle. On the first plane it becomes a one-element list.
      List<Triangle> clipOutput = null;
      foreach (var plane in PlanesList)
      {
        if (clipOutput == null)
          clipOutput = new List<Triangle>() { tri };
        // Each plane clips every piece left by the planes before it, so the result is what lies on
        // the kept side of all planes. A triangle split into two by plane 1 gives plane 2 two
        // inputs.
        clipOutput = ClipFacets(clipOutput, plane);

        if (clipOutput == null)
        {
          break;
        }
      }
      return clipOutput;
    }

    /// <summary>
    /// clip each triangle in the solid face with the plane
    /// </summary>
    public static List<Triangle> ClipFacets(List<Triangle> clipTriangles, Plane plane)
    {
      List<Triangle> clipOutput = new List<Triangle>();
      // One cut-edge list is shared by every triangle in this pass. It is passed by ref into
      // ClipFacet, which appends a segment for each triangle that the plane crosses.
      List<Vector> cutEdgeVector = new List<Vector>();
      foreach (Triangle t in clipTriangles)
      {
        // A triangle can yield zero, one or two pieces, so the output may be shorter or longer
        // than the input.
        clipOutput.AddRange(ClipFacet(t, plane, ref cutEdgeVector));
      }
      return clipOutput;
    }

    /// <summary>
    /// clip each triangle face given a single plane
    /// like subtracting each triangle 
    /// </summary>
    private static List<Triangle> ClipFacet(Triangle triangle, Plane plane, ref List<Vector> cutEdgeVector)
    {
      double alpha, beta, gamma, delta;
      double[] temp = new double[3];
      XYZ[] verts = triangle.Vertices; //cyclic h1h2h3
      // The fourth slot holds the extra vertex needed when the kept part is a quadrilateral.
      XYZ[] vertArray = { verts[0], verts[1], verts[2], null };

      // The scalar for a vertex v is -(Normal·v + D). A positive value marks a vertex to remove
      // and zero or less one to keep, so vertices lying exactly on the plane are kept.
      alpha = -plane.Normal.X;
      beta = -plane.Normal.Y;
      gamma = -plane.Normal.Z;
      delta = -plane.D;
      //compute scalar values at each vertex of the triangle 
      temp[0] = alpha * vertArray[0].X + beta * vertArray[0].Y + gamma * vertArray[0].Z + delta;
      temp[1] = alpha * vertArray[1].X + beta * vertArray[1].Y + gamma * vertArray[1].Z + delta;
      temp[2] = alpha * vertArray[2].X + beta * vertArray[2].Y + gamma * vertArray[2].Z + delta;

      List<Triangle> outputTriangles = new List<Triangle>();

      if (temp[0] > 0 && temp[1] > 0 && temp[2] > 0)
      {
        //entire face is removed, nothing is added to the output
        return ReturnValidTriangles(outputTriangles);
      }
      else if (temp[0] <= 0 && temp[1] <= 0 && temp[2] <= 0)
      {
        //entire face is kept unchanged
        Triangle tri = new Triangle(new XYZ[] { vertArray[0], vertArray[1], vertArray[2] }, StatusField.Section_NoChange);
        // The kept face gets a new array, but the vertex objects in it are the input's own.
        outputTriangles.Add(tri);
        return ReturnValidTriangles(outputTriangles);
      }
      //1 pos 2 neg******************************************
      else if (temp[0] > 0 && temp[1] <= 0 && temp[2] <= 0)
      {
        //v0v1 and v0v2 are intersecting edges. v0 is on positive side, assign end points to it
        vertArray[3] = new XYZ(
          vertArray[0].X - temp[0] * (vertArray[2].X - vertArray[0].X) / (temp[2] - temp[0]),
          vertArray[0].Y - temp[0] * (vertArray[2].Y - vertArray[0].Y) / (temp[2] - temp[0]),
          vertArray[0].Z - temp[0] * (vertArray[2].Z - vertArray[0].Z) / (temp[2] - temp[0]));
        // vertArray[3] must be computed first, because this line overwrites vertArray[0], which
        // both intersections start from. Each intersection is v0 + s·(vk − v0) with s =
        // temp[0]/(temp[0] − temp[k]). For example, temp[0] = 2 and temp[1] = -1 give s = 2/3. The
        // denominator is never zero because temp[0] > 0 and temp[k] <= 0.
        vertArray[0] = new XYZ(
          vertArray[0].X - temp[0] * (vertArray[1].X - vertArray[0].X) / (temp[1] - temp[0]),
          vertArray[0].Y - temp[0] * (vertArray[1].Y - vertArray[0].Y) / (temp[1] - temp[0]),
          vertArray[0].Z - temp[0] * (vertArray[1].Z - vertArray[0].Z) / (temp[1] - temp[0]));

        // The cut segment joins the two new points on the plane and carries the plane normal. It
        // is recorded only when IsValid finds it longer than 0.00001.
        Vector cedgeVec = new Vector(vertArray[3], vertArray[0], plane.Normal);
        if (cedgeVec.IsValid()) cutEdgeVector.Add(cedgeVec);
        // The kept quadrilateral p01, v1, v2, p02 is split along p01–v2 into two triangles in the
        // input's cyclic order, so their winding matches the original face.
        XYZ[] verticesArray = { vertArray[0], vertArray[1], vertArray[2] };
        outputTriangles.Add(new Triangle(verticesArray, StatusField.Section_Clipped));
        XYZ[] verticesArray2 = { vertArray[0], vertArray[2], vertArray[3] };
        outputTriangles.Add(new Triangle(verticesArray2, StatusField.Section_Clipped));

        return ReturnValidTriangles(outputTriangles);
      }
      else if (temp[1] > 0 && temp[0] <= 0 && temp[2] <= 0)
      {
        //v1v0 and v1v2 are intersecting edges
        vertArray[3] = vertArray[2];
        // Slot 3 saves the original v2 before this line puts the v1–v2 intersection in slot 2. The
        // right-hand side still reads the original v2. Slot 1 is replaced only afterwards, so both
        // intersections start from the original v1.
        vertArray[2] = new XYZ(
          vertArray[1].X - temp[1] * (vertArray[2].X - vertArray[1].X) / (temp[2] - temp[1]),
          vertArray[1].Y - temp[1] * (vertArray[2].Y - vertArray[1].Y) / (temp[2] - temp[1]),
          vertArray[1].Z - temp[1] * (vertArray[2].Z - vertArray[1].Z) / (temp[2] - temp[1]));
        vertArray[1] = new XYZ(
          vertArray[1].X - temp[1] * (vertArray[0].X - vertArray[1].X) / (temp[0] - temp[1]),
          vertArray[1].Y - temp[1] * (vertArray[0].Y - vertArray[1].Y) / (temp[0] - temp[1]),
          vertArray[1].Z - temp[1] * (vertArray[0].Z - vertArray[1].Z) / (temp[0] - temp[1]));

        Vector cedgeVec = new Vector(vertArray[2], vertArray[1], plane.Normal);
        if (cedgeVec.IsValid()) cutEdgeVector.Add(cedgeVec);
        // The kept quadrilateral is v0, p10, p12, v2, split along v0–p12.
        XYZ[] verticesArray = { vertArray[0], vertArray[1], vertArray[2] };
        outputTriangles.Add(new Triangle(verticesArray, StatusField.Section_Clipped));
        XYZ[] verticesArray2 = { vertArray[0], vertArray[2], vertArray[3] };
        outputTriangles.Add(new Triangle(verticesArray2, StatusField.Section_Clipped));
        return ReturnValidTriangles(outputTriangles);
      }
      else if (temp[2] > 0 && temp[0] <= 0 && temp[1] <= 0)
      {
        //v2v0 and v2v1 are intersecting edges
        vertArray[3] = new XYZ(
          vertArray[2].X - temp[2] * (vertArray[0].X - vertArray[2].X) / (temp[0] - temp[2]),
          vertArray[2].Y - temp[2] * (vertArray[0].Y - vertArray[2].Y) / (temp[0] - temp[2]),
          vertArray[2].Z - temp[2] * (vertArray[0].Z - vertArray[2].Z) / (temp[0] - temp[2]));
        // Slot 3 received the v2–v0 intersection before this line replaces slot 2, so both
        // intersections read the original v2. The kept quadrilateral is v0, v1, p21, p20, split
        // along v0–p21.
        vertArray[2] = new XYZ(
          vertArray[2].X - temp[2] * (vertArray[1].X - vertArray[2].X) / (temp[1] - temp[2]),
          vertArray[2].Y - temp[2] * (vertArray[1].Y - vertArray[2].Y) / (temp[1] - temp[2]),
          vertArray[2].Z - temp[2] * (vertArray[1].Z - vertArray[2].Z) / (temp[1] - temp[2]));

        Vector cedgeVec = new Vector(vertArray[3], vertArray[2], plane.Normal);
        if (cedgeVec.IsValid()) cutEdgeVector.Add(cedgeVec);
        XYZ[] verticesArray = { vertArray[0], vertArray[1], vertArray[2] };
        outputTriangles.Add(new Triangle(verticesArray, StatusField.Section_Clipped));
        XYZ[] verticesArray2 = { vertArray[0], vertArray[2], vertArray[3] };
        outputTriangles.Add(new Triangle(verticesArray2, StatusField.Section_Clipped));
        return ReturnValidTriangles(outputTriangles);
      }
      //1 neg 2 pos**********************************************
      else if (temp[0] <= 0 && temp[1] > 0 && temp[2] > 0)
      {
        //v1v0 and v2v0 are intersting edges
        //using formula, Q3 = Q1 + (Q2 − Q1) t

        vertArray[1] = new XYZ(
         vertArray[0].X - temp[0] * (vertArray[1].X - vertArray[0].X) / (temp[1] - temp[0]),
         vertArray[0].Y - temp[0] * (vertArray[1].Y - vertArray[0].Y) / (temp[1] - temp[0]),
          vertArray[0].Z - temp[0] * (vertArray[1].Z - vertArray[0].Z) / (temp[1] - temp[0]));
        // Only v0 is kept, so the result is the single triangle v0, p01, p02. Slot 1 was already
        // replaced, but this line reads only slots 0 and 2, which are still original.
        vertArray[2] = new XYZ(
          vertArray[0].X - temp[0] * (vertArray[2].X - vertArray[0].X) / (temp[2] - temp[0]),
          vertArray[0].Y - temp[0] * (vertArray[2].Y - vertArray[0].Y) / (temp[2] - temp[0]),
          vertArray[0].Z - temp[0] * (vertArray[2].Z - vertArray[0].Z) / (temp[2] - temp[0])
        );

        Vector cedgeVec = new Vector(vertArray[1], vertArray[2], plane.Normal);
        if (cedgeVec.IsValid()) cutEdgeVector.Add(cedgeVec);
        XYZ[] verticesArray = { vertArray[0], vertArray[1], vertArray[2] };
        outputTriangles.Add(new Triangle(verticesArray, StatusField.Section_Clipped));
        return ReturnValidTriangles(outputTriangles);
      }
      else if (temp[1] <= 0 && temp[0] > 0 && temp[2] > 0)
      {
        //v0v1 and v2v1 are intersting edges
        //using formula, Q3 = Q1 + (Q2 − Q1) t

        vertArray[0] = new XYZ(
         vertArray[1].X - temp[1] * (vertArray[0].X - vertArray[1].X) / (temp[0] - temp[1]),
         vertArray[1].Y - temp[1] * (vertArray[0].Y - vertArray[1].Y) / (temp[0] - temp[1]),
          vertArray[1].Z - temp[1] * (vertArray[0].Z - vertArray[1].Z) / (temp[0] - temp[1]));
        // Slot 0 already holds p10, but this line reads only slots 1 and 2. The kept triangle is
        // p10, v1, p12, in the input's cyclic order.
        vertArray[2] = new XYZ(
          vertArray[1].X - temp[1] * (vertArray[2].X - vertArray[1].X) / (temp[2] - temp[1]),
          vertArray[1].Y - temp[1] * (vertArray[2].Y - vertArray[1].Y) / (temp[2] - temp[1]),
          vertArray[1].Z - temp[1] * (vertArray[2].Z - vertArray[1].Z) / (temp[2] - temp[1])
        );
        Vector cedgeVec = new Vector(vertArray[0], vertArray[2], plane.Normal);
        if (cedgeVec.IsValid()) cutEdgeVector.Add(cedgeVec);
        XYZ[] verticesArray = { vertArray[0], vertArray[1], vertArray[2] };
        outputTriangles.Add(new Triangle(verticesArray, StatusField.Section_Clipped));
        return ReturnValidTriangles(outputTriangles);
      }
      else if (temp[2] <= 0 && temp[0] > 0 && temp[1] > 0)
      {
        //v0v2 and v1v2 are intersting edges
        //using formula, Q3 = Q1 + (Q2 − Q1) t

        vertArray[1] = new XYZ(
         vertArray[2].X - temp[2] * (vertArray[1].X - vertArray[2].X) / (temp[1] - temp[2]),
         vertArray[2].Y - temp[2] * (vertArray[1].Y - vertArray[2].Y) / (temp[1] - temp[2]),
          vertArray[2].Z - temp[2] * (vertArray[1].Z - vertArray[2].Z) / (temp[1] - temp[2]));
        // Slot 1 was replaced first, but this line reads only slots 2 and 0. The kept triangle is
        // p20, p21, v2.
        vertArray[0] = new XYZ(
          vertArray[2].X - temp[2] * (vertArray[0].X - vertArray[2].X) / (temp[0] - temp[2]),
          vertArray[2].Y - temp[2] * (vertArray[0].Y - vertArray[2].Y) / (temp[0] - temp[2]),
          vertArray[2].Z - temp[2] * (vertArray[0].Z - vertArray[2].Z) / (temp[0] - temp[2])
        );
        Vector cedgeVec = new Vector(vertArray[1], vertArray[0], plane.Normal);
        if (cedgeVec.IsValid()) cutEdgeVector.Add(cedgeVec);
        XYZ[] verticesArray = { vertArray[0], vertArray[1], vertArray[2] };
        outputTriangles.Add(new Triangle(verticesArray, StatusField.Section_Clipped));
        return ReturnValidTriangles(outputTriangles);
      }
      else return ReturnValidTriangles(outputTriangles);
    }

    /// <summary>
    /// remove the very small triangle interiors if any
    /// </summary>
    public static List<Triangle> ReturnValidTriangles(List<Triangle> outputTriangles)
    {
      List<Triangle> validOutputTriangles = new List<Triangle>();
      foreach (var t in outputTriangles)
      {
        XYZ[] verts = t.Vertices;
        // Both start at the extremes so the final check can tell whether any edge was measured.
        // With an empty vertex array the ratio is negative and the triangle is dropped.
        double minLen = Double.MaxValue;
        double maxLen = Double.MinValue;
        // Edges are measured cyclically, including the closing edge from the last vertex back to
        // the first.
        for (int i = 0; i < verts.Count(); i++)
        {
          double len = verts[i].DistanceTo(verts[(i + 1) % verts.Count()]);
          minLen = Math.Min(minLen, len);
          maxLen = Math.Max(maxLen, len);
        }
        // Keeps a triangle only if its shortest edge is more than 1/10000 of its longest. For
        // example, edges of 0.00005, 1 and 1 give a ratio of 0.00005, so the triangle is dropped.
        // If all vertices coincide, 0/0 is NaN, the comparison is false and the triangle is
        // dropped too.
        if (minLen / maxLen > 0.0001 && minLen != Double.MaxValue && maxLen != Double.MinValue)
        {
          validOutputTriangles.Add(t);
        }
      }
      return validOutputTriangles;
    }


    #endregion
    /// <summary>
    /// chop the triangles in the planes inwards
    /// </summary>
    /// <param name="solidInput"></param>
    /// <param name="planeInput"></param>
    /// <param name="clippedOutput"></param>
    private static void PerformClipping(List<SolidStruct> solidInput, List<Plane> planeInput, ConcurrentBag<SolidStruct> clippedOutput)
    {
      // With no planes, each input solid is passed on as the same object with its status
      // untouched.
      if (planeInput.Count == 0)
      {
        foreach (var solid in solidInput)
        {
          clippedOutput.Add(solid);
        }
      }
      else
      {
        // Solids are clipped concurrently and each adds its result to the ConcurrentBag, so the
        // output order need not follow the input order. Each iteration writes only to its own
        // newSolid.
        Parallel.ForEach(solidInput, solid =>
        {
            // The clipped pieces of every face of solid are appended to newSolid.faces through
            // AddRange below.
            SolidStruct newSolid = new SolidStruct(solid);
            foreach (Polygon face in solid.faces)
            {
              // Each face is treated as a triangle: only the first three entries of vertexArray
              // take part in clipping.
              Triangle faceTriangle = new Triangle(face.vertexArray);
              // planeInput is non-empty here, so clippedTriangles is never null.
              List<Triangle> clippedTriangles = ClipTriangleByPlanes(faceTriangle, planeInput);
              List<Polygon> newPolygon = new List<Polygon>();
              foreach (var clippedTriangle in clippedTriangles)
              {
                // Each piece copies the source face's other properties, then takes the piece's
                // vertices and status. Its normal is recomputed from the new vertices.
                Polygon clippedPolygon = new Polygon(face);
                clippedPolygon.vertexArray = clippedTriangle.Vertices;
                clippedPolygon.statusFlag = clippedTriangle.StatusFlag;
                clippedPolygon.normal = clippedPolygon.findNormal();
                newPolygon.Add(clippedPolygon);
              }
              newSolid.faces.AddRange(newPolygon);
            }

            // A solid that had faces but ends with none is marked Discarded. Otherwise, any
            // Clipped piece makes the whole solid Clipped; if there is none, the solid is
            // NoChange.
            if (newSolid.faces.Count == 0 && solid.faces.Count != 0)
            {
              //All faces discarded, mark all solid discarded
              newSolid.statusFlag = StatusField.Section_Discarded;
            }
            else if (newSolid.faces.Select(f => f.statusFlag).Contains(StatusField.Section_Clipped))
            {
              newSolid.statusFlag = StatusField.Section_Clipped;
            }
            else
            {
              newSolid.statusFlag = StatusField.Section_NoChange;
            }
            clippedOutput.Add(newSolid);

          });
        }
      }
    }
}
