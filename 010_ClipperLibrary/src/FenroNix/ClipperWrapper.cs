/*
 * Takes one flat byte buffer holding subject polylines, mask polygons and a boundary polygon. It
 * trims the polylines to the boundary, removes the parts lying inside any mask, and returns the
 * surviving polylines packed in the same layout as the subjects. ClipBytes runs three steps in
 * order: ReadScratchBytes unpacks the buffer, Clip does the geometry, and WriteScratchBytes packs
 * the result. No state is kept between calls, because each call builds fresh lists and Clipper
 * instances.
 */
using DisplayMath;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;

using ClipperLibrary;

namespace FenroNix
{
    /// <summary>
    /// The fixed GUID gives this class a stable COM identity, so COM callers can create it by that
    /// identifier.
    /// </summary>
    [ComVisibleAttribute(true)]
    [Guid("AA290768-B14A-4CE5-A11A-5943A78A75C3")]
    public class ClipperWrapper
    {
        /// <summary>
        /// The input holds three sections back to back: subject polylines, mask polygons, then
        /// boundary vertices. A buffer shorter than its counts claim makes BitConverter throw
        /// partway through the read.
        /// </summary>
        public Byte[] ClipBytes([MarshalAs(UnmanagedType.SafeArray)] ref Byte[] bytesArray)
        {
            List<List<Vector3>> subjectPolylineList = new List<List<Vector3>>();
            List<List<Vector3>> clipMaskPolygonList = new List<List<Vector3>>();
            List<Vector3> clipBoundaryPolygonList = new List<Vector3>();
            // ReadScratchBytes replaces the first two lists with new ones, but fills the boundary
            // list in place.
            ReadScratchBytes(ref bytesArray, ref subjectPolylineList, ref clipMaskPolygonList, ref clipBoundaryPolygonList);

            List<List<Vector3>> resultPolylineList = Clip(subjectPolylineList, clipMaskPolygonList, clipBoundaryPolygonList);

            Byte[] resultBytesArray = WriteScratchBytes(resultPolylineList);

            return resultBytesArray;
        }

        private List<List<Vector3>> Clip(List<List<Vector3>> subjectPolylineList, List<List<Vector3>> clipMaskPolygonList, List<Vector3> clipBoundaryPolygonList)
        {
            // A closed polygon needs at least three vertices. With fewer, including zero, the
            // boundary step is skipped and the subjects are left as read.
            if(clipBoundaryPolygonList.Count >= 3)
            {
                ClipperLibrary.Clipper boundaryClipper = new ClipperLibrary.Clipper();
                boundaryClipper.AddPath(clipBoundaryPolygonList, PolyType.ptClip, true);

                foreach (List<Vector3> polyline in subjectPolylineList)
                {
                    // Passing false adds subjects as open paths, so the results stay polylines
                    // instead of being closed into areas.
                    boundaryClipper.AddPath(polyline, PolyType.ptSubject, false);
                }

                List<List<Vector3>> boundedPolylineList = new List<List<Vector3>>();
                // Intersection keeps only the parts of each polyline inside the boundary. For
                // example, a line from x=-5 to x=5 crossing a boundary square spanning 0..10
                // returns as the piece from 0 to 5. If Execute returns false, the unbounded
                // subjects are kept.
                if (boundaryClipper.Execute(ClipType.ctIntersection, ref boundedPolylineList, PolyFillType.pftEvenOdd, PolyFillType.pftNonZero))
                {
                    subjectPolylineList = boundedPolylineList;
                }
            }

            // With no polylines there is nothing to cut, and with no masks there is nothing to
            // remove, so the current list is returned unchanged.
            if (subjectPolylineList.Count == 0 || clipMaskPolygonList.Count() == 0)
            {
                return subjectPolylineList;
            }

            ClipperLibrary.Clipper clipper = new ClipperLibrary.Clipper();

            foreach (List<Vector3> polyline in subjectPolylineList)
            {
                clipper.AddPath(polyline, PolyType.ptSubject, false);
            }

            foreach (List<Vector3> polygon in clipMaskPolygonList)
            {
                // Masks with fewer than three vertices are skipped, so degenerate masks remove
                // nothing.
                if(polygon.Count() >= 3)
                {
                    clipper.AddPath(polygon, PolyType.ptClip, true);
                }
            }

            List<List<Vector3>> resultPolylineList = new List<List<Vector3>>();
            // Difference removes every part of a polyline that lies inside any mask. The return
            // value of Execute is not checked here.
            clipper.Execute(ClipType.ctDifference, ref resultPolylineList, PolyFillType.pftEvenOdd, PolyFillType.pftNonZero);

            return resultPolylineList;
        }

        /// <summary>
        /// Each section begins with an Int32 count. For every polyline, an Int32 vertex count
        /// follows, then x, y and z as 4-byte floats. For example, one polyline with two vertices
        /// takes 4 + 4 + 2×12 = 32 bytes. The boundary section has no outer count: a single vertex
        /// count is followed directly by its vertices.
        /// </summary>
        private void ReadScratchBytes(ref Byte[] byteArray, ref List<List<Vector3>> subjectPolylineList, ref List<List<Vector3>> clipMaskPolygonList, ref List<Vector3> clipBoundaryPolygonList)
        {
            int indexCounter = 0;

            Int32 subjectPolylineCount = BitConverter.ToInt32(byteArray, indexCounter);
            indexCounter += 4;
            subjectPolylineList = new List<List<Vector3>>();
            for (int i = 0; i < subjectPolylineCount; i++)
            {
                List<Vector3> subjectPolyline = new List<Vector3>();
                Int32 subjectPolylineVertexCount = BitConverter.ToInt32(byteArray, indexCounter);
                indexCounter += 4;
                for (int j = 0; j < subjectPolylineVertexCount; j++)
                {
                    float x = BitConverter.ToSingle(byteArray, indexCounter);
                    indexCounter += 4;
                    float y = BitConverter.ToSingle(byteArray, indexCounter);
                    indexCounter += 4;
                    float z = BitConverter.ToSingle(byteArray, indexCounter);
                    indexCounter += 4;
                    subjectPolyline.Add(new Vector3(x, y, z));
                }
                subjectPolylineList.Add(subjectPolyline);
            }

            Int32 clipMaskPolygonCount = BitConverter.ToInt32(byteArray, indexCounter);
            indexCounter += 4;
            clipMaskPolygonList = new List<List<Vector3>>();
            for (int i = 0; i < clipMaskPolygonCount; i++)
            {
                List<Vector3> clipMaskPolygon = new List<Vector3>();
                Int32 clipMaskPolygonVertexCount = BitConverter.ToInt32(byteArray, indexCounter);
                indexCounter += 4;
                for (int j = 0; j < clipMaskPolygonVertexCount; j++)
                {
                    float x = BitConverter.ToSingle(byteArray, indexCounter);
                    indexCounter += 4;
                    float y = BitConverter.ToSingle(byteArray, indexCounter);
                    indexCounter += 4;
                    float z = BitConverter.ToSingle(byteArray, indexCounter);
                    indexCounter += 4;
                    clipMaskPolygon.Add(new Vector3(x, y, z));
                }
                clipMaskPolygonList.Add(clipMaskPolygon);
            }

            Int32 clipBoundaryPolygonCount = BitConverter.ToInt32(byteArray, indexCounter);
            indexCounter += 4;
            // The boundary vertices are appended to the list the caller passed in, so that list
            // should start empty.
            for (int i = 0; i < clipBoundaryPolygonCount; i++)
            {
                float x = BitConverter.ToSingle(byteArray, indexCounter);
                indexCounter += 4;
                float y = BitConverter.ToSingle(byteArray, indexCounter);
                indexCounter += 4;
                float z = BitConverter.ToSingle(byteArray, indexCounter);
                indexCounter += 4;
                clipBoundaryPolygonList.Add(new Vector3(x, y, z));
            }
        }

        /// <summary>
        /// The output mirrors the subject section of the input. An empty result yields 4 bytes that
        /// encode a count of zero.
        /// </summary>
        private Byte[] WriteScratchBytes(List<List<Vector3>> resultPolylineList)
        {
            Byte[] resultBytesArray;

            using (MemoryStream memoryStream = new MemoryStream())
            {
                using (BinaryWriter binaryWriter = new BinaryWriter(memoryStream))
                {
                    binaryWriter.Write(resultPolylineList.Count());
                    foreach (List<Vector3> resultPolyline in resultPolylineList)
                    {
                        binaryWriter.Write(resultPolyline.Count());
                        foreach (Vector3 vertex in resultPolyline)
                        {
                            // The casts keep every coordinate at 4 bytes, which matches the float
                            // reads in ReadScratchBytes.
                            binaryWriter.Write((float)vertex.X);
                            binaryWriter.Write((float)vertex.Y);
                            binaryWriter.Write((float)vertex.Z);
                        }
                    }                    

                    memoryStream.Flush();
                    // The bytes are taken before the using blocks dispose the writer and the
                    // stream.
                    resultBytesArray = memoryStream.ToArray();
                }
            }

            return resultBytesArray;
        }
    }
}
