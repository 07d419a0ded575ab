/*
 * Extends the stream reader with readers for length-prefixed UTF-8 strings, four-byte colors and
 * three-float vectors, in the field order the matching writer emits.
 */
using System.IO;
using System.Text;

namespace Eng_KDop
{
    class BinaryReader : System.IO.BinaryReader
    {
        public BinaryReader(Stream input) : base(input) { }

        public string ReadRLEString()
        {
            // The length is a plain four-byte Int32, not the base class's 7-bit encoded prefix, so
            // "abc" takes 4 + 3 = 7 bytes.
            int length = this.ReadInt32();
            return Encoding.UTF8.GetString(this.ReadBytes(length));
        }

        public Color ReadARGB()
        {
            byte A = ReadByte();
            byte R = ReadByte();
            byte G = ReadByte();
            byte B = ReadByte();

            return new Color(A, R, G, B);
        }

        public XYZ ReadXYZ()
        {
            float vX = this.ReadSingle();
            float vY = this.ReadSingle();
            float vZ = this.ReadSingle();

            return new XYZ(vX, vY, vZ);
        }
    }
}
