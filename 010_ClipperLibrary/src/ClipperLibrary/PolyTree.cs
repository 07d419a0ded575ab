/*
 * Re-exposes ClipperLib's PolyTree and PolyNode in this namespace, adding only parameterless
 * constructors.
 */
using ClipperLib;

namespace ClipperLibrary
{
    public class PolyTree : ClipperLib.PolyTree
    {
        public PolyTree()
        {
        }
    }
    public class PolyNode : ClipperLib.PolyNode
    {
        public PolyNode()
        {
        }
    }
}
