/*
 * A directed segment between two points with a normal and optional color, transmittance and
 * reflectance. ClipFacet uses it to record where a plane cut a triangle.
 */
namespace Eng_Section
{
  internal class Vector
  {
    public XYZ begin;
    public XYZ end;
    public XYZ normal;
    public int color;
    public float transmittance;
    public float reflectance;
    public bool flag = false;
    public Vector(XYZ begin, XYZ end, XYZ normal)
    {
      this.begin = begin;
      this.end = end;
      this.normal = normal;
      flag = false;
    }
    public Vector(XYZ begin, XYZ end, XYZ normal, int color, float t, float r)
    {
      this.begin = begin;
      this.end = end;
      this.normal = normal;
      flag = false;
      this.color = color;
      this.transmittance = t;
      this.reflectance = r;
    }
    internal bool IsValid()
    {
      // A segment counts as valid only when its endpoints are more than 0.00001 apart, so
      // zero-length cuts are not kept.
      if (begin.DistanceTo(end) > 0.00001)
        return true;
      return false;
    }
  }
}
