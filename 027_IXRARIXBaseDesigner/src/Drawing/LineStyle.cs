/*
 * Value type pairing a dash pattern from a fixed list with an integer thickness; the constructor
 * defaults the pattern to SOLID. Equals compares both fields exactly, and == and != delegate to
 * it.
 */
namespace IXRARIX.BaseDesigner.Drawing
{
    public struct LineStyle
    {
        public enum openGLStyles
        {
            SOLID,
            HIDDEN,
            BORDER,
            CENTER,
            DASHDOT,
            DASHED,
            DIVIDE,
            DOT,
            PHANTOM,
            WIDEDOT,
        }

        public openGLStyles Style;
        public int Thickness;

        /// <summary>
        /// A default LineStyle has Thickness 0 and SOLID, the first enum value.
        /// </summary>
        public LineStyle(int thickness, openGLStyles style = openGLStyles.SOLID)
        {
            Thickness = thickness;
            Style = style;
        }

        public override bool Equals(object obj)
        {
            if (!(obj is LineStyle))
                return false;
            var ls = (LineStyle)obj;

            return ls.Style == Style && ls.Thickness == Thickness;
        }

        public static bool operator ==(LineStyle ls1, LineStyle ls2)
        {
            return ls1.Equals(ls2);
        }
        public static bool operator !=(LineStyle ls1, LineStyle ls2)
        {
            return !ls1.Equals(ls2);
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }
    }
}
