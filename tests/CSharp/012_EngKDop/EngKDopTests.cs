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
    }
}
