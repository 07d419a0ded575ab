/*
 * Declares a segment record carrying a normal and optical values, and ClipXYZ, a point extended
 * with the bookkeeping that polygon clipping in Sectioning sets and reads.
 */
namespace Eng_KDop
{
    class Vector
    {
        public XYZ begin;
        public XYZ end;

        public XYZ normal;

        public bool flag;

        public int color;
        public float transmittance;
        public float reflectance;

        public Vector(XYZ begin, XYZ end, XYZ normal)
        {
            this.begin = begin;
            this.end = end;
            this.normal = normal;
            this.flag = false;
        }

        public Vector(XYZ begin, XYZ end, XYZ normal, int color, float t, float r)
        {
            this.begin = begin;
            this.end = end;
            this.normal = normal;
            this.flag = false;
            this.color = color;
            this.transmittance = t;
            this.reflectance = r;
        }

        /// <summary>
        /// A segment is valid only when its ends are more than 1e-5 apart.
        /// </summary>
        internal bool IsValid()
        {
            if (begin.DistanceTo(end) > 0.00001)
            {
                return true;
            }
            else
            {
                return false;
            }
        }
    }

    public class ClipXYZ : XYZ
    {
        public double distanceFromPlane;
        /// <summary>
        /// Signed position along the cut line, used as the sort key when pairing crossings.
        /// </summary>
        public double distanceFromPoint;
        public bool inside;
        public bool visited;
        /// <summary>
        /// -1 means unlinked; otherwise it is the index of the paired crossing across the cut.
        /// </summary>
        public int linkIndex = -1;
        public bool isIntersectingEdge;
        public int originalIndex = -1;

        public ClipXYZ()
            : base()
        {
        }

        public ClipXYZ(XYZ point) :
            base(point)
        {
        }

        public ClipXYZ(double x, double y, double z) :
            base(x, y, z)
        {
        }
    }
}
