using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using IXRARIX.BaseDesigner.Drawing;
using System.Windows.Forms;
using IXRARIX.Common;

namespace IXRARIX.CADImportExport
{
    /// <summary>
    /// Writes values in the order the reader expects; field widths depend on the Write overload
    /// chosen by each argument's type.
    /// </summary>
    internal static class BinaryFileWriter
    {

        public static void Write3D(BinaryWriter bw, Vector3 v)
        {
            bw.Write(v.X);
            bw.Write(v.Y);
            bw.Write(v.Z);
        }
        public static void Write3DArray(BinaryWriter bw, IList<Vector3> verts)
        {
            foreach (Vector3 v in verts)
            {
                BinaryFileWriter.Write3D(bw, v);
            }
        }

        public static void WriteColor(BinaryWriter bw, System.Drawing.Color c, bool byBlock, bool byLayer, bool byColor, bool exportACADBlack = false)
        {
            if (exportACADBlack)
            {
                //write in ACADBlack
                bw.Write(3);//ACAD color flag
                bw.Write(250);//byte value
            }
            else
            {
                bw.Write(2); //RGB color flag
                // ARGB is packed into a single int, alpha included.
                bw.Write(c.ToArgb());
            }
        }

        /// <summary>
        /// Writes the basic properties of an entity (used in all entities)
        /// Parameters: BinaryWriter class, Entity in the scene
        /// </summary>
        public static void WriteProperties(BinaryWriter bw, Entity ent, Layer layer, LineStyle ls, string blkName = "")
        {
            //Write the blockname for the entity
            BinaryFileWriter.WriteRLEString(bw, blkName);
            //Write the entities layername
            if (layer != null)
            {
                BinaryFileWriter.WriteRLEString(bw, layer.Name);
                //Write the entities layerID
                bw.Write(layer.ID); //int
            }
            else
            {
                // Entities without a layer go on layer "0" with ID 0.
                BinaryFileWriter.WriteRLEString(bw, "0");
                //Write the entities layerID
                bw.Write(0); //int
            }
            //Write the entities linestyle name
            BinaryFileWriter.WriteRLEString(bw, "SOLID");
            //Write the entities linestyle thickness
            bw.Write(ls.Thickness);
            //Write the entities visible setting as a boolean type writtern as an int
            int iVisible = System.Convert.ToInt32(ent.Visible);
            bw.Write(iVisible);
        }

        /// <summary>
        /// Method to write to the binary file the RLE encoded string.  To do this
        /// write out an integer that represents the length of the string first and then
        /// write out the string using the number of bytes calculated via the ISO-8859-1
        /// encoding of data.
        /// 
        /// Parameters:
        /// BinaryWriter class, String to write.
        /// </summary>
        public static void WriteRLEString(BinaryWriter bw, string s)
        {
            // Characters outside ISO-8859-1 become substitutes, so the byte count can differ from
            // what the text had before encoding; the length prefix is written from the byte count.
            byte[] bytesOut = Encoding.GetEncoding("iso-8859-1").GetBytes(s);
            //Write out the length of the string.
            BinaryFileWriter.WriteInt(bw, bytesOut.Length); //int
            //only write the string itself if it is not empty
            if (bytesOut.Length > 0)
            {
                //write the single byte chars to the stream.
                bw.Write(bytesOut);
            }
        }

        /// <summary>
        /// Method to write an boolean to the binary file.  Written as an
        /// integer.
        /// </summary>
        public static void WriteBool(BinaryWriter bw, bool b)
        {
            bw.Write(System.Convert.ToInt32(b));
        }

        /// <summary>
        /// Method to write an int to the binary file.
        /// </summary>
        public static void WriteInt(BinaryWriter bw, int i)
        {
            bw.Write(i);
        }

        /// <summary>
        /// Method to write an int to the binary file as a long.
        /// </summary>
        public static void WriteIntLong(BinaryWriter bw, int i)
        {
            // Widens to 8 bytes, so a reader must use an Int64 read here and not ReadLong, which
            // reads 4 bytes.
            bw.Write(System.Convert.ToInt64(i));
        }
    }


}
