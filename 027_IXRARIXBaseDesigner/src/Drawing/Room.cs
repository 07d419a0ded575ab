using System;
using System.ComponentModel;

namespace IXRARIX.BaseDesigner.Drawing
{
	/// <summary>
	/// Object designed to store shape of an entity
	/// </summary>
	[DisplayName("Room")]
	public class Room : Polyline
	{
		public Room(int id, string name, Vector3[] verticies) : base(id, verticies, true)
		{
			Label = name;
			// Rooms are drawn with a 2-wide line, the plain polyline default being 1.
			Style = new LineStyle(2, LineStyle.openGLStyles.SOLID);
		}

		private Room() { }

		[Browsable(true)]
		public string Label { get; set; }

		[Browsable(true)]
		public string Description { get; set; }

		[Browsable(false)]
		public string SequenceOfOps { get; set; }

		/// <summary>
		/// Gets the area of the polyline
		/// </summary>
		/// <returns>The area</returns>
		[Browsable(true)]
		public double Area { // Assume counter-clockwise winding
			get
			{
				// Returned without sign, so the winding direction does not matter.
				return PolygonArea();
			}
		}
	}
}
