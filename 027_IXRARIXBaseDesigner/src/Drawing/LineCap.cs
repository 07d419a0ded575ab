/*
 * Cap style for a line end, either none or an arrow, with the constructor defaulting to none.
 */
namespace IXRARIX.BaseDesigner.Drawing
{
    // Line Cap
    public struct LineCap
    {
        public CapStyle Style;

        public LineCap(CapStyle cap = CapStyle.None)
        {
            Style = cap;
        }

        public enum CapStyle
        {
            None,
            Arrow,
        }
    }
}
