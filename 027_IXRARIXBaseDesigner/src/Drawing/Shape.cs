using System;
using System.ComponentModel;
using System.Drawing;
using static IXRARIX.BaseDesigner.Drawing.Text;

namespace IXRARIX.BaseDesigner.Drawing
{
	/// <summary>
	/// Base class for all shapes
	/// </summary>
	public class Shape : Entity, ILineStylable
	{
		/// <summary>
		/// The math of the shape's global coordinate system and rotational state
		/// </summary>
		public OrientationMatrix RotationMaxtrix;
		public FillStyle Fill;

		internal Rectangle bounds = null;

		/// <summary>
		/// Only accurate to about seven digits, so angles converted back and forth may drift
		/// slightly.
		/// </summary>
		internal const double DegreesToRadians = 0.01745329; // ( PI / 180.0 ) = Pi( 3.14159 ) / Degrees in a half a circle ( 180 )
		private const Single Tolerance = 0.01f;

		public Shape(int id)
			: base(id)
		{
			// CreateLCSfromAngles returns a local coordinate system based off of two angles to construct
			// RotationMaxtrix using the orientation tilt of the shape. The math is derived from AutoCAD's local coordinate system from users.
			RotationMaxtrix = CreateLCSfromAngles(0, 0);
			Basepoint = new Vector3(0, 0, 0);
		}

		protected Shape() { }

		protected double _shapescale = 1.0;

		/// <summary>
		/// Point on the Designer Canvas (2D).  This may be assumed to be the center of the Shape.
		/// </summary>
		[Browsable(true)]
		[DisplayName("Location")]
		[Editor("2d", "")]
		public virtual Vector3 Basepoint { get; set; }

		/// <summary>
		/// Orientation of the Shape's global tit using the Macros of an autoCAD styled oMatrix 
		/// </summary>
		[Browsable(false)]
		public double Tilt
		{
            get
            {
                return CSTilt(RotationMaxtrix);
                
            }

            set
            {
                RotationMaxtrix = TiltChange(value, RotationMaxtrix);
            }
		}

		/// <summary>
		/// Orientation in degrees
		/// </summary>
		[Browsable(true)]
		public virtual double Orientation
		{
			// The stored matrix turns the other way, so the sign is flipped both on reading and on
			// writing.
			get { return -CSOrientation(RotationMaxtrix); }
			set { RotationMaxtrix = OrientationChange(-value, RotationMaxtrix); }
		}

		/// <summary>
		/// A scale factor that will be multiplied in OpenGL to any points that get drawn.
		/// </summary>
		[Browsable(false)]
		[DisplayName("Scale")]
		public double ShapeScale
		{
			get { return _shapescale; }
			set
			{
				// Zero or negative values are ignored, so the scale always stays positive.
				if (value > 0)
					_shapescale = value;
			}
		}

		/// <summary>
		/// Style of line that will be used to draw this shape
		/// </summary>
		[DisplayName("Line Style")]
		public LineStyle Style { get; set; }
		/// <summary>
		/// Bounds need to be assigned by Derived classes
		/// </summary>
		public Rectangle Bounds
		{
            get
            {
				// A copy is handed out so callers cannot change the cached bounds.
				if (bounds != null)
					return (Rectangle)bounds.DeepCopy();
				return null;
            }
        }

		#region Matrix Calculations

		/// <summary>
		/// Computes the orientation on the XY axis
		/// in the form of degree angles
		/// </summary>
		/// <param name="Local"></param>
		/// <returns></returns>
		public static double CSOrientation(OrientationMatrix Local)
		{
			// Atan2 is given X first, so the angle is measured from the Y axis and then moved back
			// 90 degrees.
			return (Atan2yDeg(Local.I.X, Local.I.Y) - 90);
		}

		public static double CSTilt(OrientationMatrix Local)
		{
			double Tilt = Math.Acos(Local.K.Z) / DegreesToRadians;
			// Acos alone cannot tell the sign, so a negative J.Z means a negative tilt.
			if (Local.J.Z < 0) Tilt = -Tilt;
			return Tilt;
		}

		/// <summary>
		/// Returns a matrix of 2 matrix objects relative to order of operation
		/// </summary>
		/// <param name="m1">Applied second</param>
		/// <param name="m2">Applied first</param>
		/// <returns></returns>
		public static OrientationMatrix OrientationMatrixMultiply(OrientationMatrix m1, OrientationMatrix m2)
		{
			OrientationMatrix matrix = new OrientationMatrix();

			matrix.I.X = m1.I.X * m2.I.X + m1.J.X * m2.I.Y + m1.K.X * m2.I.Z;
			matrix.J.X = m1.I.X * m2.J.X + m1.J.X * m2.J.Y + m1.K.X * m2.J.Z;
			matrix.K.X = m1.I.X * m2.K.X + m1.J.X * m2.K.Y + m1.K.X * m2.K.Z;

			matrix.I.Y = m1.I.Y * m2.I.X + m1.J.Y * m2.I.Y + m1.K.Y * m2.I.Z;
			matrix.J.Y = m1.I.Y * m2.J.X + m1.J.Y * m2.J.Y + m1.K.Y * m2.J.Z;
			matrix.K.Y = m1.I.Y * m2.K.X + m1.J.Y * m2.K.Y + m1.K.Y * m2.K.Z;

			matrix.I.Z = m1.I.Z * m2.I.X + m1.J.Z * m2.I.Y + m1.K.Z * m2.I.Z;
			matrix.J.Z = m1.I.Z * m2.J.X + m1.J.Z * m2.J.Y + m1.K.Z * m2.J.Z;
			matrix.K.Z = m1.I.Z * m2.K.X + m1.J.Z * m2.K.Y + m1.K.Z * m2.K.Z;
			return matrix;
		}

		public OrientationMatrix OrientationChange(double Orientation, OrientationMatrix Local)
		{
			// Keeps the current tilt while the orientation is replaced.
			double Tilt = CSTilt(Local) * DegreesToRadians;

			return new OrientationMatrix()
			{
				I = new Vector3(Math.Cos(Orientation * DegreesToRadians), -Math.Sin(Orientation * DegreesToRadians), 0),
				J = new Vector3(Math.Cos(Tilt) * Math.Sin(Orientation * DegreesToRadians), Math.Cos(Tilt) * Math.Cos(Orientation * DegreesToRadians), Math.Sin(Tilt)),
				K = new Vector3(-Math.Sin(Tilt) * Math.Sin(Orientation * DegreesToRadians), -Math.Sin(Tilt) * Math.Cos(Orientation * DegreesToRadians), Math.Cos(Tilt))
			};
		}
		public OrientationMatrix TiltChange(double Tilt, OrientationMatrix Local)
		{
			// Keeps the current orientation while the tilt is replaced.
			double Orientation = CSOrientation(Local) * DegreesToRadians;

			return new OrientationMatrix()
			{
				I = new Vector3(Math.Cos(Orientation), -Math.Sin(Orientation), 0),
				J = new Vector3(Math.Sin(Orientation) * Math.Cos(Tilt * DegreesToRadians), Math.Cos(Orientation) * Math.Cos(Tilt * DegreesToRadians), Math.Sin(Tilt * DegreesToRadians)),
				K = new Vector3(-Math.Sin(Tilt * DegreesToRadians) * Math.Sin(Orientation), -Math.Sin(Tilt * DegreesToRadians) * Math.Cos(Orientation), Math.Cos(Tilt * DegreesToRadians))
			};
		}

		public static OrientationMatrix CreateLCSfromAngles(double Orientation, double Tilt)
		{
			return new OrientationMatrix()
			{
				I = new Vector3(Math.Cos(Orientation * DegreesToRadians), -Math.Sin(Orientation * DegreesToRadians), 0),
				J = new Vector3(Math.Cos(Tilt * DegreesToRadians) * Math.Sin(Orientation * DegreesToRadians), Math.Cos(Tilt * DegreesToRadians) * Math.Cos(Orientation * DegreesToRadians), Math.Sin(Tilt * DegreesToRadians)),
				K = new Vector3(-Math.Sin(Tilt * DegreesToRadians) * Math.Sin(Orientation * DegreesToRadians), -Math.Sin(Tilt * DegreesToRadians) * Math.Cos(Orientation * DegreesToRadians), Math.Cos(Tilt * DegreesToRadians))
			};
		}

		internal static double Atan2y(double X, double Y)
		{
			if (X > 0)
			{
				if (Y > 0)
				{
					return Math.Atan(X / Y);
				}
				else
				{
					return Math.Atan(-X / Y);
				}
			}
			else if (X < 0)
			{
				if (Y > 0)
				{
					return -(Math.Atan(-X / Y));
				}
				else
				{
					return -Math.Atan(-Y / -X);
				}
			}
			else
			{
				if (Y >= 0)
				{
					return 0;
				}
				else
				{
					return Math.PI;
				}
			}
		}

		internal static double Atan2yDeg(double X, double Y)
		{
			double Angle = Math.Atan2(X, Y);
			// Negative angles are moved up by one full turn, so the result lies between 0 and 360
			// degrees.
			if (Angle < 0) Angle += (Math.PI * 2);
			return Angle /= DegreesToRadians;


		}

		#endregion

		/// <summary>
		/// A deep copy creates a new instance of the object and its properties along with it
		/// </summary>
		/// <returns></returns>
		public override Entity DeepCopy()
		{
			// Shallow copy: the bounds rectangle, Style and the matrix contents may still be
			// shared with the original.
			return (Shape)this.MemberwiseClone();
		}

		/// <summary>
		/// Moves the shape by the given distance
		/// </summary>
		/// <param name="distance"></param>
		public override void Move(Vector3 distance)
		{
			Basepoint = (Basepoint + distance);
		}

		public override void Scale(Vector3 basepoint, double xScale, double yScale)
		{
			Basepoint = ScalePoint2D(basepoint, Basepoint, xScale, yScale);
			// Only the X factor is used, so the shape scales evenly even when the two factors
			// differ.
			ShapeScale *= xScale;
		}

		public override void Rotate(Vector3 rotateAbout, double degreeAngle)
		{
			Basepoint = RotatePoint2D(rotateAbout, Basepoint, degreeAngle);
			// Rotating turns both the position about rotateAbout and the shape's own orientation.
			Orientation += degreeAngle;
		}

		public override bool Equals(Entity obj)
		{
			var other = obj as Shape;
			if (other == null)
				return false;
			bool retval = base.Equals(obj);
			retval = retval && other.Basepoint == Basepoint;
			retval = retval && other.RotationMaxtrix == RotationMaxtrix;
			retval = retval && Math.Abs(other.Orientation - Orientation) < Tolerance;
			retval = retval && Math.Abs(other.ShapeScale - ShapeScale) < Tolerance;
			// The cached bounds are compared by reference, so two equal shapes with separately
			// built bounds are not equal.
			retval = retval && (object)other.bounds == bounds; //adaquate for proper code - referenced objects should never be edited without being remade first.
			retval = retval && other.Style == Style;
			retval = retval && other.Fill == Fill;
			return retval;
		}
	}
}
