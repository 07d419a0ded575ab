/*
 * Lets an entity carry a connection id that can be read and reassigned.
 */
namespace IXRARIX.BaseDesigner.Drawing
{
    public interface IConnectable
    {
        int ConnectionID { get; set; }
    }
}
