using System.Collections.Concurrent;
using System.Windows.Media.Media3D;

namespace Eng_Section
{
  public enum KDopType : short
  {
    Type_Default,
    Type_BoundingVolume,
  }

  /// <summary>
  /// Short-backed status shared by faces and whole solids.
  /// </summary>
  public enum StatusField : short
  {
    Section_NoChange, //no clipping done on face
    Section_Clipped, //face was cut
    Section_Discarded, //face was removed
  }
}
