/*
 * Extends the standard binary reader and writer with the formats the sectioning files use: strings
 * as an int32 byte count followed by UTF-8 bytes, colours as four bytes, and points as three
 * floats. The classes reuse the System.IO names inside Eng_Section, so code in that namespace that
 * names BinaryReader or BinaryWriter gets these versions and their extra methods.
 */
using System;
using System.Linq;
using System.Text;
using System.IO;



namespace Eng_Section
{
    class BinaryReader : System.IO.BinaryReader
    {
        public BinaryReader(Stream input):base(input)
        {

        }
        public string ReadRLEString()
        {
            // The length prefix counts UTF-8 bytes, as WriteRLEString writes it.
            int length = this.ReadInt32();
            return Encoding.UTF8.GetString(this.ReadBytes(length));
        }

        /// <summary>
        /// Reads alpha, red, green, blue, the byte order WriteARGB writes.
        /// </summary>
        public Color ReadARGB()
        {
            byte A = ReadByte();
            byte R = ReadByte();
            byte G = ReadByte();
            byte B = ReadByte();
            return new Color(A,R, G, B);
        }

        public XYZ ReadXYZ()
        {
            float X = this.ReadSingle();
            float Y = this.ReadSingle();
            float Z = this.ReadSingle();
            return new XYZ(X,Y,Z);
        }


    }

    class BinaryWriter: System.IO.BinaryWriter
    {
        public BinaryWriter(System.IO.Stream output):base(output)
        {

        }

        public void WriteRLEString(string value)
        {
            // A null string is written as a zero length with no bytes.
            value = value ?? "";
            // use a UTF8 encoding & a string length-aware write
            int length = Encoding.UTF8.GetByteCount(value);
            this.WriteInteger(length);
            Write(Encoding.UTF8.GetBytes(value));
        }

        /// <summary>
        /// Writes 0 for alpha whatever color.A holds, and writes a null colour as grey 128, 128,
        /// 128.
        /// </summary>
        public void WriteARGB(Color color)
        {
            if (color == null)
            {
                color = new Color(128, 128, 128);
            }
            this.Write((byte)0);
            this.Write(color.R);
            this.Write(color.G);
            this.Write(color.B);
        }

        public void WriteXYZ(XYZ value)
        {
            if (value == null) value = new XYZ();
            this.WriteFloat((float)value.X);
            this.WriteFloat((float)value.Y);
            this.WriteFloat((float)value.Z);
        }

        public void WriteFloat(float value)
        {
            this.Write(value);
        }

        public void WriteInteger(int value)
        {
            this.Write(value);
        }

        public void WriteInteger16(short value)
        {
            this.Write(value);
        }

        /// <summary>
        /// Writes an int32 count followed by the bytes; null and empty arrays both come out as a
        /// lone count of 0.
        /// </summary>
        public void WriteByte(byte[] value)
        {
            if (value != null && value.Count()>0)
            {
                WriteInteger(value.Count());
                Write(value);
            }
            else
            {
                WriteInteger(0);
            }
        }

    }
}
