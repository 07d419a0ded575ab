/*
 * Bundles a polyline of vectors with its subject-or-clip role and whether the path is closed.
 */
using System.Collections.Generic;

#region Imports

using DW = DisplayMath;
#endregion
namespace ClipperLibrary
{
	public class Path
	{
		public List<DW.Vector3> polyline;
		public PolyType polyType;
		public bool Closed;
		
		public Path(List<DW.Vector3> polyline, PolyType polyType, bool Closed)
		{
			// Keeps the caller's list itself rather than a copy, so later changes to that list
			// show here.
			this.polyline = polyline;
			this.polyType = polyType;
			this.Closed = Closed;
		}
	}
}
