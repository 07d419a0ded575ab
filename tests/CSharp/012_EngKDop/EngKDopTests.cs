/*
 * Runs the KDop geometry code on small models and checks what it keeps. Two tests write a box and
 * a grid of cubes to a temp folder, run the program through GeometryFile.RunMain and read
 * KDopOutput.bin back as solids keyed by name. One test calls PerformKDOPS by reflection on
 * hand-built solids, and one clips a concave face with Sectioning.ClipPolygonsByPlane.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using CYRINO.Tests.EngGeometry;
using Xunit;

namespace CYRINO.Tests.EngKDop
{
    public class EngKDopTests
    {
        [Fact]
        public void GridOfSmallCubesBecomesOneHullAndTheBoxStays()
        {
            string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "engkdop_" + System.Guid.NewGuid().ToString("N"))).FullName;
            string input = GeometryFile.WriteBoxAndGrid(folder);
            // This stale file is longer than the run's output, so the reads below check that a new
            // run replaces an older, longer result.
            File.WriteAllBytes(Path.Combine(folder, "KDopOutput.bin"), new byte[20000]); // a longer output of an earlier run

            GeometryFile.RunMain(typeof(Eng_KDop.Polygon), input);

            var solids = GeometryFile.Read(Path.Combine(folder, "KDopOutput.bin"));
            var hull = solids["grid"].Groups.SelectMany(g => g).ToList();
            Assert.Equal(0x0100, solids["grid"].Status);
            Assert.Equal(6, hull.Count); // 54 faces of 9 cubes -> one box around them
            var xs = hull.SelectMany(f => f).Select(v => v[0]).ToList();
            var zs = hull.SelectMany(f => f).Select(v => v[2]).ToList();
            Assert.Equal(0, xs.Min(), 4); Assert.Equal(1.4, xs.Max(), 4);
            Assert.Equal(0, zs.Min(), 4); Assert.Equal(0.4, zs.Max(), 4);
            Assert.Equal(0, solids["box"].Status); // 6 faces: under the 10 a group needs
            Assert.Equal(6, solids["box"].Groups[0].Count);
            Directory.Delete(folder, true);
        }

        [Fact]
        public void ASolidAlreadyMarkedClippedKeepsOneClippedBit()
        {
            string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "engkdop_" + System.Guid.NewGuid().ToString("N"))).FullName;
            // The solids start with status 0x0100, yet the grid must still collapse to 6 faces and
            // keep exactly 0x0100.
            string input = GeometryFile.WriteBoxAndGrid(folder, status: 0x0100);

            GeometryFile.RunMain(typeof(Eng_KDop.Polygon), input);

            var solids = GeometryFile.Read(Path.Combine(folder, "KDopOutput.bin"));
            Assert.Equal(6, solids["grid"].Groups.SelectMany(g => g).Count());
            Assert.Equal(0x0100, solids["grid"].Status);
            Directory.Delete(folder, true);
        }

        [Fact]
        public void SameNamedSolidsWithDifferentGroupShapesKeepTheirOwnFaces()
        {
            List<Eng_KDop.Polygon> Faces(float x, float s) => GeometryFile.Cube(x, 0, 0, s).Select(f => new Eng_KDop.Polygon(f.Select(v => new Eng_KDop.XYZ(v[0], v[1], v[2])).ToArray(), new Eng_KDop.XYZ(0, 0, 1), 7, 0, 0.5f)).ToList();
            // Both solids share the name "s", the unit cube at the origin and the overall box from
            // 0 to 3, and transformToOrigin adds 10 to x.
            Eng_KDop.SolidStruct Solid(int id, float x, float s) => new Eng_KDop.SolidStruct { id = id, name = "s", group_faces = { Faces(0, 1), Faces(x, s) },
                transformToOrigin = new System.Windows.Media.Media3D.Matrix3D(1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 10, 0, 0, 1) };
            var perform = typeof(Eng_KDop.Polygon).Assembly.GetType("Eng_KDop.Program").GetMethod("PerformKDOPS");

            var output = (IEnumerable<Eng_KDop.SolidStruct>)perform.Invoke(null, new object[] { new[] { Solid(1, 2, 1), Solid(2, 2.5f, 0.5f) } }); // same overall box, colours and group count

            // Solid 2's second cube starts at x 2.5, and 2.5 + 10 = 12.5; had it taken solid 1's
            // faces, the minimum would be 2 + 10 = 12.
            Assert.Equal(12.5, output.Single(s => s.id == 2).group_faces[1].SelectMany(p => p.vertexArray).Min(v => v.X), 4);
        }

        [Fact]
        public void APlaneThroughBothArmsOfAUShapedFaceLeavesTwoPieces()
        {
            // A 3×3 square with a notch from x 1 to 2 cut down to y 1, which leaves two arms
            // reaching up to y 3.
            var u = new[] { (0, 0), (3, 0), (3, 3), (2, 3), (2, 1), (1, 1), (1, 3), (0, 3) }.Select(p => new Eng_KDop.XYZ(p.Item1, p.Item2, 0)).ToArray();
            var face = new Eng_KDop.Polygon(u, new Eng_KDop.XYZ(0, 0, 1), 7, 0, 0.5f);

            var pieces = Eng_KDop.Sectioning.ClipPolygonsByPlane(new List<Eng_KDop.Polygon> { face }, new Eng_KDop.Plane(new Eng_KDop.XYZ(0, 1, 0), -2)); // keeps y > 2

            // Above y 2 only the arms remain, each a rectangle like (0,2),(1,2),(1,3),(0,3), so
            // the face splits into two 4-vertex pieces rather than one polygon bridging the notch.
            Assert.Equal(2, pieces.Count);
            Assert.All(pieces, p => Assert.Equal(4, p.vertexArray.Length));
        }
    }
}
