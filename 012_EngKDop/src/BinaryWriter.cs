/*
 * Extends the stream writer with the counterparts of the custom reader's formats, plus thin
 * wrappers around the base Write overloads. Each composite writer replaces null input with a
 * default value before writing, so a record's layout never depends on missing data.
 */
using System.IO;
using System.Linq;
using System.Text;

namespace Eng_KDop
{
    class BinaryWriter : System.IO.BinaryWriter
    {
        public BinaryWriter(Stream output) : base(output) { }

        public void WriteRLEString(string value)
        {
            // A null string is written as count 0 with no bytes, so it reads back as an empty
            // string.
            if (value == null)
                value = "";
            int length = Encoding.UTF8.GetByteCount(value);
            // The count is the UTF-8 byte count, not the character count; "é" writes 2, then two
            // bytes.
            WriteInteger(length);
            Write(Encoding.UTF8.GetBytes(value));
        }

        public void WriteARGB(Color color)
        {
            if (color == null)
                color = new Color(128, 128, 128);
            // Four bytes in A, R, G, B order, matching ReadARGB; the first is a constant zero.
            Write((byte)0);
            Write(color.R);
            Write(color.G);
            Write(color.B);
        }

        public void WriteXYZ(XYZ value)
        {
            if (value == null)
                value = new XYZ();
            WriteFloat((float) value.X);
            WriteFloat((float) value.Y);
            WriteFloat((float) value.Z);
        }

        public void WriteFloat(float value)
        {
            Write(value);
        }

        public void WriteInteger(int value)
        {
            Write(value);
        }

        public void WriteByte(byte[] value)
        {
            // Writes a count followed by the raw bytes; null and empty arrays both collapse to a
            // lone zero count.
            if (value != null && value.Count() > 0)
            {
                WriteInteger(value.Count());
                Write(value);
            }
            else
                WriteInteger(0);
        }

        public void WriteShort(short value)
        {
            Write(value);
        }
    }
}
