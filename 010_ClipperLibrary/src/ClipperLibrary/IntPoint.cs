/*
 * Wraps a ClipperLib integer point and converts it to and from the double-based vector types.
 */
using ClipperLib;
using DisplayMath;

namespace ClipperLibrary
{
    public class IntPoint
    {
        public IntPoint(ClipperLib.IntPoint ip)
        {
            intPoint = ip;
        }

        public IntPoint(Vector2 pt)
        {
            // The long casts truncate toward zero, so 2.9 becomes 2 and -2.9 becomes -2; the
            // Vector3 constructor also discards Z.
            intPoint = new ClipperLib.IntPoint((long)pt.X, (long)pt.Y);
        }

        public IntPoint(Vector3 pt)
        {
            intPoint = new ClipperLib.IntPoint((long)pt.X, (long)pt.Y);
        }

        public ClipperLib.IntPoint intPoint;

        public Vector2 PointToVector2()
        {
            return new Vector2(intPoint.X, intPoint.Y);
        }
        public Vector3 PointToVector3(double z)
        {
            return new Vector3(intPoint.X, intPoint.Y, z);
        }
    }
}
