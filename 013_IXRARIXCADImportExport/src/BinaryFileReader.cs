using IXRARIX.BaseDesigner.Drawing;
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace IXRARIX.CADImportExport
{
    /// <summary>
    /// Static readers for the binary drawing exchange format. Values are read in file order, so
    /// every call must match the layout the writer produced.
    /// </summary>
    public class BinaryFileReader
    {
        /// <summary>
        /// Read in a boolean from the binary file and store it in an int format.
        /// </summary>
        public static int ReadBoolean(BinaryReader br)
        {
            // Booleans are stored as 4-byte ints; nonzero values are returned unchanged rather
            // than mapped to 1.
            return br.ReadInt32();
        }
        public static Vector3 Read3DFromDouble(BinaryReader br)
        {
            Vector3 v = new Vector3
            {
                X = br.ReadDouble(),
                Y = br.ReadDouble(),
                Z = br.ReadDouble()
            };
            return v;
        }
        public static Vector3 Read3DFromSingle(BinaryReader br)
        {
            Vector3 v = new Vector3
            {
                X = br.ReadSingle(),
                Y = br.ReadSingle(),
                Z = br.ReadSingle()
            };
            return v;
        }

        /// <summary>
        /// Read in a long from the binary file and store it in an int format.
        /// </summary>
        public static int ReadLong(BinaryReader br)
        {
            return br.ReadInt32();
        }

        /// <summary>
        /// Read in the RLE for the given character and it's length, return the result
        /// of the read in.
        /// </summary>
        public static string ReadRLEChars(BinaryReader br)
        {
            //Temporary storage for the length of the character that is coming into this function.
            int length = br.ReadInt32();
            // The length prefix is validated before it is used. On seekable streams it is also
            // clamped to the bytes that remain, so a corrupt length cannot request a huge buffer.
            if (length < 0)
                throw new InvalidDataException("Negative string length in binary file.");
            Stream stream = br.BaseStream;
            if (stream.CanSeek)
                length = (int)Math.Min(length, Math.Max(0L, stream.Length - stream.Position));
            // One byte per character (ISO-8859-1), matching WriteRLEString.
            return Encoding.GetEncoding("iso-8859-1").GetString(br.ReadBytes(length));
        }

        /// <summary>
        /// Read the given number of single precision vertices, growing the result
        /// only as vertices are actually present in the file.
        /// </summary>
        private static List<Vector3> ReadSingleVerts(BinaryReader br, int numVerts)
        {
            if (numVerts < 0)
                throw new InvalidDataException("Negative vertex count in binary file.");
            // Capacity is not preset from numVerts, so a bogus count fails on end of stream rather
            // than by allocating a large list up front.
            var verts = new List<Vector3>();
            for (int v = 0; v < numVerts; v++)
            {
                verts.Add(Read3DFromSingle(br));
            }
            return verts;
        }
        /// <summary>
        /// Read in a double from the binary file.
        /// </summary>
        public static double ReadDouble(BinaryReader br)
        {
            //Temporary storage for the double precision number that is read from the file.
            double d = br.ReadDouble();

            //Return the double precision number that was read in via the binary reader.
            return d;
        }

        /// <summary>
        /// Read in a single (regular float in .NET) from the binary file.
        /// </summary>
        public static float ReadSingle(BinaryReader br)
        {
            //Temporary storage for the single precision number that is read from the file.
            float f = br.ReadSingle();

            //Return the single precision number that was read in via the binary reader.
            return f;
        }

        /// <summary>
        /// Hacky way to read in the vertices of the polyline.
        /// </summary>
        public static Vector3[] readPolylineVerts(BinaryReader br)
        {

            //Read the number of vertices.
            int numVerts = br.ReadInt32();

            //Read in the vertex.
            List<Vector3> verts = ReadSingleVerts(br, numVerts);
            return verts.ToArray();
        }

        /// <summary>
        /// Hacky way to read in the vertices of the polygon.
        /// </summary>
        public static Vector3[] readPolygonVerts(BinaryReader br)
        {

            //Read the number of vertices.
            int numVerts = br.ReadInt32();

            //Read in the vertex.
            List<Vector3> verts = ReadSingleVerts(br, numVerts);

            //Now take the first vertex and add wrap it around to the end since this is a polygon.
            verts.Add(verts.Count > 0 ? verts[0] : default(Vector3));
            return verts.ToArray();
        }
    }
}
