/*
 * An axis-aligned box described by a center Basepoint, a Width along X and a Length along Y (shown
 * as "Height"). The box can be turned by the inherited Orientation. Equality uses a 0.01 tolerance
 * on the two sizes.
 */
using System;
using System.ComponentModel;

namespace IXRARIX.BaseDesigner.Drawing
{
	[DisplayName("Rectangle")]
	public class Rectangle : Shape
	{
		private const double Tolerance = 0.01;

		public Rectangle(int id)
			: base(id)
		{

		}

		public Rectangle(int id, Vector3 basepoint, double width, double length)
			: base(id)
		{
			Basepoint = basepoint;
			Width = width;
			Length = length;
		}

		protected Rectangle() { }

		[Browsable(true)]
		[DisplayName("Width")]
		public virtual double Width { get; set; }
		[Browsable(true)]
		[DisplayName("Height")]
		public virtual double Length { get; set; }

		/// <summary>
		/// Get verticies as an untiled shape
		/// </summary>
		/// <returns>Array of verticies</returns>
		public Vector3[] GetVerticies()
		{
			// Five points are returned because the last one repeats the first to close the
			// outline. With Width 4, Length 2, Basepoint (10,5) and no rotation, they are (8,4),
			// (12,4), (12,6), (8,6), (8,4).
			var retval = new Vector3[5];
			retval[0] = new Vector3(-Width / 2.0, -Length / 2.0, 0);
			retval[1] = new Vector3(0 + Width / 2.0, -Length / 2.0, 0);
			retval[2] = new Vector3(0 + Width / 2.0, 0 + Length / 2.0, 0);
			retval[3] = new Vector3(-Width / 2.0, 0 + Length / 2.0, 0);
			retval[4] = new Vector3(-Width / 2.0, -Length / 2.0, 0);

			for (int i = 0; i < retval.Length; i++)
			{
				// Corners are rotated about the local origin before being shifted to Basepoint, so
				// the rectangle turns about its own center. Orientations of 0.25 degrees or less
				// are ignored.
				if (Math.Abs(Orientation) > .25)
				{
					retval[i] = RotatePoint2D(new Vector3(0, 0, 0), retval[i], Orientation);
				}
				retval[i] = retval[i] + Basepoint;
			}

			return retval;
		}

		/// <summary>
		/// Width follows xScale and Length follows yScale, while the center is scaled about the
		/// given point.
		/// </summary>
		public override void Scale(Vector3 basepoint, double xScale, double yScale)
		{
			Basepoint = ScalePoint2D(basepoint, Basepoint, xScale, yScale);
			Width *= xScale;
			Length *= yScale;
		}

		public override bool Equals(Entity obj)
		{
			var other = obj as Rectangle;
			if (other == null)
				return false;
			return base.Equals(other) && Math.Abs(Width - other.Width) < Tolerance && Math.Abs(Length - other.Length) < Tolerance && Basepoint == other.Basepoint;
		}

		/// <summary>
		/// Gets the area of the Rectange
		/// </summary>
		/// <returns>The area</returns>
		public double Area()
		{
			return Width * Length;
		}

	}
}
