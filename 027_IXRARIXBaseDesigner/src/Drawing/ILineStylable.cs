/*
 * Marks entities whose line style can be read and set.
 */
namespace IXRARIX.BaseDesigner.Drawing
{
    public interface ILineStylable
    {
        LineStyle Style { get; set; }

    }
}
