/*
 * Point entity: a Location with a marker style and a Size, defaulting to a filled square of size
 * 1. Move, Scale and Rotate each act on Location alone. It does not override Equals, so
 * Entity.Equals compares only visibility, layer and color.
 */
namespace IXRARIX.BaseDesigner.Drawing
{
    public class Point : Entity
    {
        public enum PointStyle
        {
            DOT,
            CROSS,
            XCROSS,
            ASTERISK,
            DIAMOND,
            SQUARE,
            CIRCLE,
            FILLEDSQUARE,
            PYRAMID,
            CUBE,
            SPHERE,
            TRIANGLE
        }

        public Point(Vector3 loc, int id) : base(id)
        {
            Location = loc;
            Size = 1;
            Style = PointStyle.FILLEDSQUARE;
        }

        private Point() { }

        public Vector3 Location { get; set; }

        public PointStyle Style { get; set; }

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
    }
}
