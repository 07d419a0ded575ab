using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using System.ComponentModel;

namespace IXRARIX.BaseDesigner.Drawing
{
	[DisplayName("Line")]
	public class Polyline : Entity, ILineStylable
	{
		public int ConnectionID;

		public Polyline(int id, Vector3[] verticies)
			: base(id)
		{
			// Stores the caller's array itself, so later Move, Scale and Rotate calls change that
			// array in place.
			Vertices = verticies;
			Closed = false;
			Style = new LineStyle(1, LineStyle.openGLStyles.SOLID);
		}

		public Polyline(int id, Vector3[] verticies, bool closed)
			: base(id)
		{
			Vertices = verticies;
			Closed = closed;
			Style = new LineStyle(1, LineStyle.openGLStyles.SOLID);
		}

		public Polyline(int id, Vector3[] verticies, bool closed, LineStyle style)
			: base(id)
		{
			Vertices = verticies;
			Closed = closed;
			Style = style;
		}

		protected Polyline()
		{
			Vertices = new Vector3[0];
		}

		public Vector3[] Vertices { get; set; }

		[Browsable(false)]
		public bool Closed { get; set; }

		[DisplayName("Color")]
		[Category("Line")]
		public override Color Color { get; set; }

		[DisplayName("Line Style")]
		[Category("Line")]
		public LineStyle Style { get; set; }

		public LineCap StartCap { get; set; }
		public LineCap EndCap { get; set; }

		public override Entity DeepCopy()
		{
			// MemberwiseClone shares the Vertices array, so it is cloned to keep the copies apart;
			// Style is still shared.
			Polyline newPoly = (Polyline)this.MemberwiseClone();
			newPoly.Vertices = (Vector3[])Vertices.Clone();
			return newPoly;
		}

		public override void Move(Vector3 distance)
		{
			for (int i = 0; i < Vertices.Length; i++)
				Vertices[i] += distance;
		}

		/// <param name="basepoint">center point of the scaling</param>
		/// <param name="xScale">scale factor in the x direction</param>
		/// <param name="yScale">scale factor in the y direction</param>
		public override void Scale(Vector3 basepoint, double xScale, double yScale)
		{
			for (int i = 0; i < Vertices.Length; i++)
				Vertices[i] = ScalePoint2D(basepoint, Vertices[i], xScale, yScale);
		}

		public override void Rotate(Vector3 rotateAbout, double degreeAngle)
		{
			for (int i = 0; i < Vertices.Length; i++)
				Vertices[i] = RotatePoint2D(rotateAbout, Vertices[i], degreeAngle);
		}

		/// <summary>
		/// Shoelace formula over the closing edge too (j wraps to 0). A 2 by 3 axis-aligned
		/// rectangle gives 6 either way round, since the sign is dropped. Zero vertices give 0 / 2
		/// = 0.
		/// </summary>
		public double PolygonArea()
		{
			int i, j;
			double area = 0;
			for (i = 0; i < Vertices.Length; i++)
			{
				// The modulo pairs the last vertex with the first, so the ring closes even when
				// Closed is false.
				j = (i + 1) % Vertices.Length;
				area += Vertices[i].X * Vertices[j].Y;
				area -= Vertices[i].Y * Vertices[j].X;
			}
			area = area / 2;
			return (area < 0 ? -area : area); /* Assume counter-clockwise winding */
		}

		/// <summary>
		/// Returns the vertex that last lowered either the X or the Y minimum, which need not be a
		/// single point holding both. With no vertices the result is the zero vector.
		/// </summary>
		public Vector3 FindLowerLeft()
		{
			Vector3 min = new Vector3(double.MaxValue, double.MaxValue, 0);
			Vector3 retval = new Vector3();

			foreach (Vector3 v in Vertices)
			{
				if (v.X < min.X)
				{
					min.X = v.X;
					retval = v;
				}

				if (v.Y < min.Y)
				{
					min.Y = v.Y;
					retval = v;
				}
			}

			return retval;
		}

		/// <summary>
		/// The result is centred on the box: for X 0..4 and Y 2..8 it has Width 4, Length 6 and
		/// Basepoint (2, 5). With no vertices the sizes come from MinValue minus MaxValue and are
		/// meaningless.
		/// </summary>
		public Rectangle GetBounds()
		{
			Vector3 min = new Vector3(double.MaxValue, double.MaxValue, 0);
			Vector3 max = new Vector3(double.MinValue, double.MinValue, 0);

			foreach (Vector3 v in Vertices)
			{
				if (v.X < min.X)
					min.X = v.X;
				if (v.Y < min.Y)
					min.Y = v.Y;
				if (v.X > max.X)
					max.X = v.X;
				if (v.Y > max.Y)
					max.Y = v.Y;
			}

			var retval = new Rectangle(ID);
			retval.Width = max.X - min.X;
			retval.Length = max.Y - min.Y;
			retval.Basepoint = new Vector3(min.X + retval.Width / 2, min.Y + retval.Length / 2, 0);
			return retval;
		}

		/**
		 * Determines whether a Polyline is self crossing.
		 * @return	True if the Polyline crosses itself.
		 */
		public bool IsSelfCrossing()
		{
			// Segment i runs from vertex i to i + 1, so both loops stop one short of the end.
			for (var i = 0; i < Vertices.Length - 1; i++)
			{
				/* Inner loop */
				for (var j = 0; j < Vertices.Length - 1; j++)
				{
					/* Don't check against self. */
					if (i == j)
						continue;
					/* Don't check against two adjacent segments against one another. */
					if (j + 1 == i || j == i + 1)
						continue;
					/* Don't check first and last segment if they connect. */
					if (((j + 1) % (Vertices.Length - 1) == i || (i + 1) % (Vertices.Length - 1) == j) && Vertices[0] == Vertices[Vertices.Length - 1])
						continue;
					/* Finally, do the check. */
					if (VisualMath.doSegmentsIntersect(Vertices[i], Vertices[i + 1], Vertices[j], Vertices[j + 1]))
						return true;
				}
			}
			return false;
		}

		/**
		 * Makes sure there are no two adjacent identical points in a Polyline.
		 * Sometimes this can cause some harmful math bugs.
		 */
		public void CleanUpRepeatedVerticies()
		{
			if (Vertices.Length > 1)
			{
				// Stops at Length - 1, so a repeat between the last two vertices is removed too.
				for (var i = 0; i < Vertices.Length - 1; i++)
				{
					if (Vertices[i] == Vertices[i + 1])
					{
						var verts = new List<Vector3>(Vertices);
						verts.RemoveAt(i + 1);
						Vertices = verts.ToArray();
						/* Recurse until all repeats are clean. */
						CleanUpRepeatedVerticies();
						return;
					}
				}
			}
		}

		/**
		 * Average segment length could be used to determine where to put attribute labels.
		 */
		public double AverageSegmentLength()
		{
			var retVal = 0.0;
			// Sums every segment but the last one, yet divides by the vertex count, not the
			// segment count.
			for (var i = 0; i < Vertices.Length - 2; i++)
				if (Vertices[i] != Vertices[i + 1])
					retVal += Vector3.Distance(Vertices[i], Vertices[i + 1]);
			if (retVal > 0)
				retVal /= Vertices.Length;
			return retVal;
		}
	}
}
