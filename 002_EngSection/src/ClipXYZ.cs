/*
 * Point type for triangle clipping that extends XYZ with per-point bookkeeping: plane and point
 * distances, link and original indices, and inside, visited and intersecting-edge flags, starting
 * at zero, -1 or false.
 */
using System.Windows.Media.Media3D;
using System.Collections.Concurrent;

namespace Eng_Section
{
  /// <summary>
  /// point class for clipping triangles
  /// </summary>
  public class ClipXYZ : XYZ
  {
    public double distanceFromPlane = 0;
    public double distanceFromPoint = 0;
    public int linkIndex = -1;
    public int originalIndex = -1;
    public bool inside = false;
    public bool visited = false;
    public bool isIntersectingEdge = false;

    public ClipXYZ() : base()
    {
    }

    public ClipXYZ(XYZ point) : base(point)
    {
    }

    public ClipXYZ(double x, double y, double z) : base(x, y, z)
    {
    }

  }
}
