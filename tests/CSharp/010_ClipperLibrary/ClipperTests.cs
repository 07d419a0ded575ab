/*
 * Exercises two clipping entry points. FenroNix.ClipperWrapper.ClipBytes is fed a hand-built
 * binary buffer of lines, masks and a boundary. ClipperLibrary.Clipper is given 3D squares on the
 * tilted plane z = x. WriteShape and Square build the inputs, and the byte output is decoded with
 * the same layout it was encoded with.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using DisplayMath;
using Xunit;

namespace CYRINO.Tests.ClipperLibraryTests
{
    public class ClipperTests
    {
        /// <summary>
        /// Encodes one shape as an Int32 point count, followed by x, y and z as Single for each
        /// point.
        /// </summary>
        private static void WriteShape(BinaryWriter w, params float[][] points)
        {
            w.Write(points.Length);
            foreach (var p in points) { w.Write(p[0]); w.Write(p[1]); w.Write(p[2]); }
        }

        [Fact]
        public void ClipBytesKeepsTheLineInsideTheBoundaryLessTheMask()
        {
            // Buffer layout: line count, the lines, mask count, the masks, then the boundary with
            // no count before it.
            var stream = new MemoryStream();
            using (var w = new BinaryWriter(stream))
            {
                w.Write(1); // one line crossing the boundary at x = 0 and x = 10, at height z = 2
                WriteShape(w, new[] { -5f, 5, 2 }, new[] { 15f, 5, 2 });
                w.Write(1); // one mask from x = 4 to 6
                WriteShape(w, new[] { 4f, 4, 2 }, new[] { 6f, 4, 2 }, new[] { 6f, 6, 2 }, new[] { 4f, 6, 2 });
                WriteShape(w, new[] { 0f, 0, 2 }, new[] { 10f, 0, 2 }, new[] { 10f, 10, 2 }, new[] { 0f, 10, 2 }); // boundary
            }
            byte[] bytes = stream.ToArray();

            byte[] result = new FenroNix.ClipperWrapper().ClipBytes(ref bytes);

            // Read back as a segment count, then for each segment a point count and its xyz
            // floats. Each segment is reduced to its sorted x values, and segments are ordered by
            // their first x, so the order ClipBytes returns them in does not matter.
            var r = new BinaryReader(new MemoryStream(result));
            var segments = Enumerable.Range(0, r.ReadInt32())
                .Select(_ => Enumerable.Range(0, r.ReadInt32()).Select(__ => new[] { r.ReadSingle(), r.ReadSingle(), r.ReadSingle() }).ToArray())
                .Select(s => s.Select(p => p[0]).OrderBy(x => x).ToArray())
                .OrderBy(s => s[0]).ToList();
            // The line from x = -5 to 15 is cut to 0..10 by the boundary and loses 4..6 to the
            // mask, leaving 0..4 and 6..10. Rounding to three places absorbs float error.
            Assert.Equal(2, segments.Count);
            Assert.Equal(new[] { 0f, 4f }, segments[0].Select(x => (float)System.Math.Round(x, 3)));
            Assert.Equal(new[] { 6f, 10f }, segments[1].Select(x => (float)System.Math.Round(x, 3)));
        }

        private static List<Vector3> Square(double from, double to) // on the tilted plane z = x
        {
            // Corners in order (from,from), (to,from), (to,to), (from,to), with z equal to x so
            // that all four lie on one plane.
            return new List<Vector3> { new Vector3(from, from, from), new Vector3(to, from, to), new Vector3(to, to, to), new Vector3(from, to, from) };
        }

        [Fact]
        public void ExecuteIntersectsTwoSquaresOnATiltedPlane()
        {
            var clipper = new ClipperLibrary.Clipper();
            clipper.AddPath(Square(0, 4), ClipperLibrary.PolyType.ptSubject, true);
            clipper.AddPaths(new List<List<Vector3>> { Square(2, 6) }, ClipperLibrary.PolyType.ptClip, true);
            var solution = new List<List<Vector3>>();

            // Squares 0..4 and 2..6 overlap in the square 2..4; Execute reports true here and
            // false for the non-coplanar pair below.
            Assert.True(clipper.Execute(ClipperLibrary.ClipType.ctIntersection, ref solution));

            var contour = Assert.Single(solution);
            Assert.Equal(5, contour.Count); // closed: the first point repeats at the end
            // Corners are matched within 1e-6 wherever they occur, so the check does not depend on
            // where the contour starts.
            foreach (var corner in Square(2, 4))
                Assert.Contains(contour, p => ClipperLibrary.ClipperHelper.V3EqualTol(p, corner, 1e-6));
        }

        [Fact]
        public void DifferenceWithAHoleGivesEachContourOnce()
        {
            var clipper = new ClipperLibrary.Clipper();
            clipper.AddPath(Square(0, 6), ClipperLibrary.PolyType.ptSubject, true);
            clipper.AddPath(Square(2, 4), ClipperLibrary.PolyType.ptClip, true);
            var solution = new List<List<Vector3>>();

            // Square 2..4 lies strictly inside square 0..6, so cutting it out leaves a hole.
            clipper.Execute(ClipperLibrary.ClipType.ctDifference, ref solution);

            Assert.Equal(2, solution.Count); // the outline and its hole
        }

        [Fact]
        public void ParallelSquaresAtDifferentHeightsAreNotClipped()
        {
            var lifted = Square(2, 6).Select(p => new Vector3(p.X, p.Y, p.Z + 1)).ToList(); // same normal, one higher
            var clipper = new ClipperLibrary.Clipper();
            clipper.AddPath(Square(0, 4), ClipperLibrary.PolyType.ptSubject, true);
            clipper.AddPath(lifted, ClipperLibrary.PolyType.ptClip, true);
            var solution = new List<List<Vector3>>();

            Assert.False(clipper.Execute(ClipperLibrary.ClipType.ctIntersection, ref solution));
            Assert.Equal(2, solution.Count); // the input comes back as it was
        }
    }
}
