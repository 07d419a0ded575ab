/*
 * Circle shape whose only own data is Radius; Equals adds a radius match within 0.01 to the base
 * shape test.
 */
using System;
using System.ComponentModel;

namespace IXRARIX.BaseDesigner.Drawing
{
    [DisplayName("Circle")]
    public class Circle : Shape
    {
        public Circle(int id)
            : base(id)
        {
        }

        public double Radius { get; set; }
        public override bool Equals(Entity obj)
        {
            Circle c = obj as Circle;
            if (c == null)
                return false;
            return base.Equals(c) && Math.Abs(c.Radius - Radius) < 0.01f;
        }
    }
}
