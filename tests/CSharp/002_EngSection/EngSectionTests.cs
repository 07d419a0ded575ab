/*
 * Runs the Eng_Section console program in-process on a generated solids file and reads back the
 * SectionOutput.bin it writes beside the input, checking each solid's status, its faces after
 * clipping, and that the solid's matrix comes through unchanged.
 */
using System.IO;
using System.Linq;
using CYRINO.Tests.EngGeometry;
using Xunit;

namespace CYRINO.Tests.EngSection
{
    public class EngSectionTests
    {
        [Fact]
        public void SectioningClipsTheBoxKeepsTheGridAndDiscardsTheSolidAbove()
        {
            // A fresh folder per test keeps the two tests' SectionOutput.bin files apart; it is
            // deleted only when every assert before the delete passes.
            string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "engsection_" + System.Guid.NewGuid().ToString("N"))).FullName;
            string input = GeometryFile.WriteBoxAndGrid(folder);

            GeometryFile.RunMain(typeof(Eng_Section.Polygon), input);

            var solids = GeometryFile.Read(Path.Combine(folder, "SectionOutput.bin"));
            Assert.Equal(1, solids["box"].Status);
            Assert.Equal(5, solids["box"].Groups[0].Count); // the top is cut away, the sides are cut to z = 1
            Assert.All(solids["box"].Groups[0].SelectMany(f => f), v => Assert.True(v[2] <= 1.00001f));
            Assert.Equal(0, solids["grid"].Status);
            // Nine cubes of six faces give 54, so the grid, wholly below z = 1, comes through
            // uncut with status 0.
            Assert.Equal(54, solids["grid"].Groups[0].Count);
            // This cube spans z 3 to 3.4, wholly above the plane, so it keeps no faces and gets
            // status 2.
            Assert.Equal(2, solids["über"].Status);
            Assert.Empty(solids["über"].Groups[0]);
            Directory.Delete(folder, true);
        }

        [Fact]
        public void ATurnWhoseEntriesSumToZeroIsKept()
        {
            string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "engsection_" + System.Guid.NewGuid().ToString("N"))).FullName;
            var halfTurn = new float[] { -1, 0, 0, 0, 0, -1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1 }; // 180 degrees about z
            string input = GeometryFile.WriteBoxAndGrid(folder, matrix: halfTurn);

            GeometryFile.RunMain(typeof(Eng_Section.Polygon), input);

            var solids = GeometryFile.Read(Path.Combine(folder, "SectionOutput.bin"));
            // The diagonal -1, -1, 1, 1 sums to zero; the matrix must come back exactly as
            // written.
            Assert.Equal(halfTurn, solids["box"].Matrix);
            Directory.Delete(folder, true);
        }
    }
}
