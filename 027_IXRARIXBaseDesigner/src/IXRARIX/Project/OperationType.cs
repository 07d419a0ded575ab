/*
 * Two enums: the kinds of selection or measurement operation, and the kinds of input value, which
 * are coordinate, angle or distance.
 */
using System.Drawing.Design;
using IXRARIX.BaseDesigner.Drawing;

namespace IXRARIX.Project
{
    public enum OperationType
    {
        Basepoint,
        SelectOne,
        SelectMany,
        SelectAdd,
        SelectRemove,
        RepeatLast,
        Angle,
        Distance
    }

    public enum OperationInputType
    {
        Coordinate,
        Angle,
        Distance
    }



   

}
