/*
 * Defines an ARGB color class of four byte channels, and an equality comparer that treats two
 * colors as equal when all four channels match.
 */
using System.Collections.Generic;
using System.Windows.Media;
using System.Windows.Media.Media3D;

namespace Eng_KDop
{
    public class MyColorComparer : IEqualityComparer<Color>
    {
        public bool Equals(Color c1, Color c2)
        {
            // A null on either side returns false, so two nulls are not equal.
            if (c1 == null || c2 == null) return false;

            return c1.A == c2.A && c1.R == c2.R && c1.G == c2.G && c1.B == c2.B;
        }

        public int GetHashCode(Color obj)
        {
            // The hash is the sum of the channels, so (1,2,0,0) and (0,0,2,1) hash alike; Equals
            // still tells them apart.
            return obj.A.GetHashCode() + obj.R.GetHashCode() + obj.G.GetHashCode() + obj.B.GetHashCode();
        }

    }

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
}
