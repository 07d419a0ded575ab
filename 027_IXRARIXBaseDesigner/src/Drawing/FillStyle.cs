/*
 * Value type describing a fill: whether there is one, its solid color and its opacity, with == and
 * != routed through Equals.
 */
using System;

namespace IXRARIX.BaseDesigner.Drawing
{
    public struct FillStyle
    {
        public const double Tolerance = 0.01;
        public bool hasFill;
        public System.Drawing.Color Solid;
        public double Opacity;

        /// <summary>
        /// This constructor sets white at opacity 1, whereas a default FillStyle has opacity 0 and
        /// an empty color.
        /// </summary>
        public FillStyle(bool hasFill)
        {
            this.hasFill = hasFill;
            Solid = System.Drawing.Color.White;
            Opacity = 1;
        }
        public override bool Equals(object obj)
        {
            if (!(obj is FillStyle))
                return false;
            var ls = (FillStyle)obj;
            return base.Equals(obj) && ls.hasFill == hasFill &&
                Math.Abs(ls.Opacity - Opacity) < Tolerance &&
                ls.Solid == Solid;
        }

        public static bool operator ==(FillStyle ls1, FillStyle ls2)
        {
            return ls1.Equals(ls2);
        }
        public static bool operator !=(FillStyle ls1, FillStyle ls2)
        {
            return !ls1.Equals(ls2);
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }
    }

}
