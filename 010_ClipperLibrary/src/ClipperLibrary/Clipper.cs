using ClipperLib;
using DisplayMath;
using System.Collections.Generic;
using System.Linq;

namespace ClipperLibrary
{
    /// <summary>
    /// Wraps the Clipper library so 3D planar outlines can be clipped: they are moved into an
    /// integer 2D plane, clipped, and mapped back.
    /// </summary>
    public class Clipper : ClipperLib.Clipper
    {
        public Clipper(int InitOption = 0) : base(InitOption)
        {
        }

        /// <summary>
        /// The 3D input is kept here and only handed to the base clipper inside Execute, after it
        /// has been transformed.
        /// </summary>
        List<Path> pathList = new List<Path>();
        private Matrix4 transformTo2D;
        private Matrix4 transformToCenter;
        private Matrix4 transformToIntScale;
        private double z;

        public void AddPath(List<Vector3> polyline, PolyType polyType, bool Closed)
        {
            pathList.Add(new Path(polyline, polyType, Closed));
        }

        public void AddPaths(List<List<Vector3>> polyline, PolyType polyType, bool Closed)
        {
            foreach (var path in polyline)
            {
                AddPath(path, polyType, Closed);
            }
        }

        /// <summary>
        /// Uses one fill rule for both subject and clip paths.
        /// </summary>
        public bool Execute(ClipType clipType, ref List<List<Vector3>> solution, PolyFillType fillType = PolyFillType.pftEvenOdd)
        {
            return Execute(clipType, ref solution, fillType, fillType);
        }

        public bool Execute(ClipType clipType, ref List<List<Vector3>> solution, PolyFillType subjFillType, PolyFillType clipFillType)
        {
            // Clear orphaned Clip
            base.Clear();
            // check all polylines are on the same plane
            if (ClipperHelper.VerifyPlanarity(pathList))
            {
                // Move all vertices to center of the solid
                ClipperHelper.TransformToCenter(pathList, out transformToCenter);
                // Transform all vertices to an acceptable scale for the Clipper library
                ClipperHelper.TransformToIntScale(pathList, out transformToIntScale);
                // Transform all the vertices to 2D space
                ClipperHelper.TransformTo2D(pathList, out transformTo2D, out z);

                // Casting to long drops the fractional part, so scaling must already be applied
                // here.
                foreach (var path in pathList)
                {
                    var intPaths = (from point3D in path.polyline
                                    select new IntPoint(point3D).intPoint).ToList();
                    AddPath(intPaths, path.polyType, path.Closed);
                }

                var polyTree = new PolyTree();
                bool ok = Execute(clipType, polyTree, subjFillType, clipFillType);
                if (ok)
                {
                    var result2D = new List<List<Vector2>>();
                    // ResolvePolyNode already takes in each node's holes and nested outers, so only
                    // the top-level nodes are walked here.
                    foreach (ClipperLib.PolyNode polyNode in polyTree.Childs)
                    {
                        result2D.AddRange(ClipperHelper.ResolvePolyNode(polyNode));
                    }
                    // The inverses are applied in reverse order: 2D, then scale, then centering.
                    solution = ClipperHelper.TransformTo3D(result2D, transformTo2D.Inverted(), z);
                    solution = ClipperHelper.Transform3D(solution, transformToIntScale.Inverted());
                    solution = ClipperHelper.Transform3D(solution, transformToCenter.Inverted());
                }
                else
                {
                    // When clipping fails, the input polylines come back in their transformed
                    // coordinates, because TransformPaths replaced them.
                    solution = (from path in pathList select path.polyline).ToList();
                }

                return ok;
            }

            // if not all polylines are on the same plane, return the polylines themselves
            solution = (from path in pathList select path.polyline).ToList();

            return false;
        }

        /// <summary>
        /// Also drops the stored 3D paths so the next Execute starts empty.
        /// </summary>
        public override void Clear()
        {
            base.Clear();
            pathList.Clear();
        }
    }
}
