/*
 * Circular arc shape: a center in Basepoint, a Radius, and start and end angles in degrees, where
 * an end angle below the start wraps through 0. GetVerticies and ToLine both turn the arc into
 * points. GetVerticies makes one point per degree and rotates it about the center by Orientation,
 * while ToLine makes a fixed count and adds Orientation to each angle. Scale folds any pending
 * ShapeScale into Radius before applying the new factor.
 */
using System;
using System.ComponentModel;

namespace IXRARIX.BaseDesigner.Drawing
{
    [DisplayName("Arc")]
    public class Arc : Shape
    {
        public int ConnectionID;
        /// <summary>
        /// Equals treats radii and angles as equal when they differ by less than this; for the
        /// integer ConnectionID it amounts to exact equality.
        /// </summary>
        private const double Tolerance = 0.1;

        public Arc(int id) : base(id)
        {
        }

        // constructors
        public Arc(int id, Vector3 center, double radius, double startAngle, double endAngle) : base(id)
        {
            Basepoint = center;
            Radius = radius;
            StartAngle = startAngle;
            EndAngle = endAngle;
        }

        private Arc()
        {
        }

        // Properties

        public double Radius { get; set; }

        public double StartAngle { get; set; }

        public double EndAngle { get; set; }

        // Returns one vertex for every degree of the arc.
        public Vector3[] GetVerticies()
        {
            // One vertex per whole degree: 0 to 90 gives 90 points, the last at 89. An end angle
            // below the start wraps past 0 degrees, as in ToLine.
            var vertices = new Vector3[(int)(EndAngle >= StartAngle ? EndAngle - StartAngle : 360 - StartAngle + EndAngle)];
            // Equal start and end angles give an empty array, and a fractional span is truncated:
            // 10 to 55.5 gives 45 vertices.
            for(int i = 0; i < vertices.Length; i++)
            {
                var degree = (StartAngle + i) * degreeToRadian;

                vertices[i] = Basepoint + new Vector3(Math.Cos(degree) * Radius, Math.Sin(degree) * Radius, 0);
                if (Orientation != 0.0)
                {
                    vertices[i] = RotatePoint2D(Basepoint, vertices[i], Orientation);
                }
            }
            return vertices;
        }

        /// <summary>
        /// A ShapeScale other than 1 is multiplied into Radius and then reset to 1, so it is
        /// applied only once. Radius follows xScale alone, and yScale only moves the center.
        /// Example: radius 5, ShapeScale 2 and xScale 3 give radius 30.
        /// </summary>
        public override void Scale(Vector3 basepoint, double xScale, double yScale)
        {
            if (ShapeScale != 1)
                Radius *= ShapeScale;

            Basepoint = ScalePoint2D(basepoint, Basepoint, xScale, yScale);
            Radius *= xScale;
            ShapeScale = 1;
        }

        /// <summary>
        /// Angles are not wrapped, so repeated rotations can push them past 360; Orientation is
        /// left as it is.
        /// </summary>
        public override void Rotate(Vector3 rotateAbout, double degreeAngle)
        {
            Basepoint = RotatePoint2D(rotateAbout, Basepoint, degreeAngle);
            StartAngle += degreeAngle;
            EndAngle += degreeAngle;
        }

        /// <summary>
        /// Points start at StartAngle and step by span divided by numSegments, so the last one sits
        /// a step short of EndAngle: 0 to 90 with 8 segments gives 0, 11.25, up to 78.75. Equal
        /// angles take the else branch and cover a full 360 degrees, and zero segments give an
        /// empty array.
        /// </summary>
        internal Vector3[] ToLine(int numSegments)
        {
            Vector3[] pts = new Vector3[numSegments];
            double dt = 0;
            if (StartAngle < EndAngle)
            {
                dt = (EndAngle - StartAngle) / numSegments;
            }
            else
            {
                dt = (360 - StartAngle + EndAngle) / numSegments;
            }


            for (int i = 0; i < numSegments; i++)
            {
                Vector3 v = Basepoint;
                v.X += Radius * Math.Cos((StartAngle + i * dt + Orientation) * degreeToRadian);
                v.Y += Radius * Math.Sin((StartAngle + i * dt + Orientation) * degreeToRadian);
                pts[i] = v;
            }
            return pts;
        }

        public override bool Equals(Entity obj)
        {
            if (!(obj is Arc arc))
                return false;
            return base.Equals(arc) && Math.Abs(arc.Radius - Radius) < Tolerance
                && Math.Abs(arc.StartAngle - StartAngle) < Tolerance
                && Math.Abs(arc.EndAngle - EndAngle) < Tolerance
                && Math.Abs(arc.ConnectionID - ConnectionID) < Tolerance
                && arc.Basepoint == Basepoint;
        }
    }
}
