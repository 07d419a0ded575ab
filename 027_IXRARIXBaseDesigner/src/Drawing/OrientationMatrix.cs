/*
 * Value type holding three vectors I, J and K. Equals compares each one through Vector3's ==, and
 * the == and != operators delegate to Equals.
 */
namespace IXRARIX.BaseDesigner.Drawing
{
    public struct OrientationMatrix
    {
        public Vector3 I, J, K;

        public OrientationMatrix(Vector3 i, Vector3 j,Vector3 k)
        {
            I = i;
            J = j;
            K = k;
        }

        /// <summary>
        /// Copies the appropriate values for new instance
        /// </summary>
        /// <returns>A new instance of the orientation matrix</returns>
        public OrientationMatrix DeepCopy()
        {
            // MemberwiseClone on a struct boxes this value and copies it; a plain assignment of
            // the struct copies the same three fields.
            return (OrientationMatrix)this.MemberwiseClone();
        }

        public override bool Equals(object obj)
        {
            if (!(obj is OrientationMatrix))
                return false;
            var other = (OrientationMatrix)obj;
            return (other.I == I) && (other.J == J) && (other.K == K);
        }

        public static bool operator ==(OrientationMatrix om1, OrientationMatrix om2)
        {
            return om1.Equals(om2);
        }
        public static bool operator !=(OrientationMatrix om1, OrientationMatrix om2)
        {
            return !om1.Equals(om2);
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }
    }
    
}
