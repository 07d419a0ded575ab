/*
 * Arrow marker at Location pointing along Direction, with Size 1 and LocationIsBase true by
 * default. Move, Scale and Rotate change only Location, so scaling or rotating leaves Direction
 * and Size untouched. Equals adds exact Location and Direction matches and a 0.01 Size tolerance
 * to the base entity test.
 */
using System;
using System.ComponentModel;

namespace IXRARIX.BaseDesigner.Drawing
{
    [DisplayName("Arrow")]
    public class Arrow : Entity
    {
        private const double Tolerance = 0.01;

        public Arrow(int id, Vector3 location, Vector3 direction) : base(id)
        {
            Location = location;
            Direction = direction;
            Size = 1;
            LocationIsBase = true;
        }

        public bool LocationIsBase { get; set; }

        public Vector3 Location { get; set; }

        public Vector3 Direction { get; set; }

        public double Size { get; set; }

        public override void Move(Vector3 distance)
        {
            Location += distance;
        }

        public override void Scale(Vector3 basepoint, double xScale, double yScale)
        {
            Location = ScalePoint2D(basepoint, Location, xScale, yScale);
        }

        public override void Rotate(Vector3 rotateAbout, double degreeAngle)
        {
            Location = RotatePoint2D(rotateAbout, Location, degreeAngle);
        }

        public override bool Equals(Entity obj)
        {
            Arrow a = obj as Arrow;
            if (a == null)
                return false;
            return base.Equals(a) &&
                a.Location == Location &&
                a.Direction == Direction &&
                (Math.Abs(a.Size - Size) < Tolerance);
        }

        
    }
 
    
}
