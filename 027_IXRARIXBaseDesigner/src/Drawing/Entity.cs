/*
 * Base class for drawing entities: an ID, visibility, color and layer, plus abstract Move, Scale
 * and Rotate that each subclass implements. RotatePoint2D and ScalePoint2D transform one point
 * about a given center and keep its Z, and subclasses call them from those methods. DeepCopy is a
 * member-wise copy that subclasses may extend. Equals(Entity) compares only the shared visual
 * settings.
 */
using System;
using System.ComponentModel;

namespace IXRARIX.BaseDesigner.Drawing
{
    public abstract class Entity
    {
        /// <summary>
        /// Angles are kept in degrees and turned into radians by multiplying by this value just
        /// before Math.Cos or Math.Sin.
        /// </summary>
        public static double degreeToRadian = 0.0174532925199432954743716805978692718781530857086181640625;

        public abstract void Move(Vector3 distance);

        public abstract void Scale(Vector3 basepoint, double xScale, double yScale);

        public abstract void Rotate(Vector3 rotateAbout, double degreeAngle);

        public Entity(int id)
        {
            ID = id;
            Visible = true;
        }

        /// <summary>
        /// Entities made through this constructor start with ID 0 and Visible false, unlike those
        /// from the public one.
        /// </summary>
        protected Entity()
        {
        }

        [Browsable(true)]
        [ReadOnly(true)]
        [Category("DEBUG")]
        public int ID { get; internal set; }

        [Browsable(false)]
        public bool Visible { get; set; }

        [Browsable(true)]
        [DisplayName("Color")]
        public virtual System.Drawing.Color Color { get; set; }

        [Browsable(true)]
        [Editor("combo", "layers")]
        [Category("LAYER")]
        public int Layer { get; set; }

        public virtual Entity DeepCopy()
        {
            return (Entity)MemberwiseClone();
        }

        /// <summary>
        /// Rotates the offset from rotateAbout by degree: (1,0) rotated about the origin by 90
        /// gives about (0,1).
        /// </summary>
        protected Vector3 RotatePoint2D(Vector3 rotateAbout, Vector3 ptToRotate, double degree)
        {

            double rad = (degree) * degreeToRadian;

            double newX, newY;
            double cosRad = Math.Cos(rad);
            double sinRad = Math.Sin(rad);
            newX = cosRad * (ptToRotate.X - rotateAbout.X) - sinRad * (ptToRotate.Y - rotateAbout.Y) + rotateAbout.X;
            newY = sinRad * (ptToRotate.X - rotateAbout.X) + cosRad * (ptToRotate.Y - rotateAbout.Y) + rotateAbout.Y;

            return new Vector3(newX, newY, ptToRotate.Z);
        }

        /// <summary>
        /// With scaleAbout (1,1), point (4,2) and scales 2 and 3, the offset (3,1) becomes (6,3)
        /// and the result (7,4).
        /// </summary>
        protected Vector3 ScalePoint2D(Vector3 scaleAbout, Vector3 ptToScale, double xScale, double yScale)
        {
            var diff = ptToScale - scaleAbout;

            diff.X *= xScale;
            diff.Y *= yScale;

            return (diff + scaleAbout);
        }

        /// <summary>
        /// Overloads rather than overrides object.Equals. ID is not compared, so entities with
        /// different IDs but the same visibility, layer and color match.
        /// </summary>
        public virtual bool Equals(Entity obj)
        {
            Entity p = obj;
            if (p == null)
                return false;

            return (p.Visible == Visible) &&
                (p.Layer == Layer) &&
                (p.Color == Color);
        }
    }
}
