/*
 * Builds and parses the binary solids file: WriteBoxAndGrid writes one clipping plane and three
 * solids made of cubes, and Read parses a file of the same layout into solids keyed by name,
 * skipping fields the tests do not check and asserting that every byte was consumed. RunMain
 * starts the program under test through its assembly entry point, so a test writes an input, runs
 * the program, then reads its output.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace CYRINO.Tests.EngGeometry
{
    /// <summary>
    /// Writes and reads the solids file of Eng_Section / Eng_KDop: planes (nx, ny, nz, d), then solids
    /// (status, kDOP type, id, name, layer, colour, 16 matrix floats, groups of faces).
    /// </summary>
    public static class GeometryFile
    {
        /// <summary>
        /// Groups holds the solid's face groups; each face is an array of xyz vertices.
        /// </summary>
        public class Solid
        {
            public int Id;
            public string Name;
            public short Status;
            public float[] Matrix;
            public List<List<float[][]>> Groups = new List<List<float[][]>>();
        }

        /// <summary>
        /// Returns the six quad faces of an axis-aligned cube with its lowest corner at (x, y, z)
        /// and side s; P takes 0 or 1 per axis, so Cube(0, 0, 0, 2) spans 0 to 2. Every face is
        /// wound so that its right-hand normal points out of the cube.
        /// </summary>
        public static float[][][] Cube(float x, float y, float z, float s)
        {
            float[] P(int i, int j, int k) => new[] { x + i * s, y + j * s, z + k * s };
            return new[]
            {
                new[] { P(0,0,0), P(0,1,0), P(1,1,0), P(1,0,0) }, new[] { P(0,0,1), P(1,0,1), P(1,1,1), P(0,1,1) },
                new[] { P(0,0,0), P(1,0,0), P(1,0,1), P(0,0,1) }, new[] { P(0,1,0), P(0,1,1), P(1,1,1), P(1,1,0) },
                new[] { P(0,0,0), P(0,0,1), P(0,1,1), P(0,1,0) }, new[] { P(1,0,0), P(1,1,0), P(1,1,1), P(1,0,1) },
            };
        }

        /// <summary>A box 2 on a side, a 3 x 3 grid of 0.4 cubes and a cube above z = 1; one plane keeps z &lt;= 1.
        /// Every solid gets the status and the 16 matrix floats given (all zero: no transform).</summary>
        public static string WriteBoxAndGrid(string folder, short status = 0, float[] matrix = null)
        {
            // Grid cubes sit at 0, 0.5 and 1.0 on x and y with gaps of 0.1, all between z 0 and
            // 0.4, so all of them lie below the plane.
            var solids = new[]
            {
                ("box", Cube(0, 0, 0, 2)),
                ("grid", Enumerable.Range(0, 9).SelectMany(n => Cube(n % 3 * 0.5f, n / 3 * 0.5f, 0, 0.4f)).ToArray()),
                ("über", Cube(0, 0, 3, 0.4f)), // a name of more UTF-8 bytes than chars
            };
            string path = Path.Combine(folder, "input.bin");
            using (var w = new BinaryWriter(File.Create(path)))
            {
                w.Write(1);
                foreach (float f in new float[] { 0, 0, -1, 1 }) w.Write(f);
                w.Write(solids.Length);
                for (int s = 0; s < solids.Length; s++)
                {
                    // Status, then a kDOP type of 0, then ids counted from 1.
                    w.Write(status); w.Write((short)0); w.Write(s + 1);
                    // The length prefix counts UTF-8 bytes, so a char count would misread "über"
                    // by one byte.
                    w.Write(Encoding.UTF8.GetByteCount(solids[s].Item1)); w.Write(Encoding.UTF8.GetBytes(solids[s].Item1));
                    // Layer and colour, written as two zero ints; Read skips these 8 bytes.
                    w.Write(0); w.Write(0);
                    for (int i = 0; i < 16; i++) w.Write(matrix == null ? 0f : matrix[i]);
                    // One face group per solid, then its face count.
                    w.Write(1); w.Write(solids[s].Item2.Length);
                    for (int f = 0; f < solids[s].Item2.Length; f++)
                    {
                        var face = solids[s].Item2[f];
                        // Four 4-byte values precede each face's vertex count; Read skips these as
                        // 16 bytes.
                        w.Write(f); w.Write(0f); w.Write(7); w.Write(0.5f); w.Write(face.Length);
                        foreach (var v in face) foreach (float c in v) w.Write(c);
                    }
                }
            }
            return path;
        }

        public static Dictionary<string, Solid> Read(string path)
        {
            var result = new Dictionary<string, Solid>();
            using (var r = new BinaryReader(File.OpenRead(path)))
            {
                int planes = r.ReadInt32();
                // Each plane is four floats, 16 bytes.
                r.ReadBytes(planes * 16);
                int count = r.ReadInt32();
                for (int s = 0; s < count; s++)
                {
                    var solid = new Solid { Status = r.ReadInt16() };
                    r.ReadInt16();
                    solid.Id = r.ReadInt32();
                    solid.Name = Encoding.UTF8.GetString(r.ReadBytes(r.ReadInt32()));
                    r.ReadBytes(8);
                    solid.Matrix = Enumerable.Range(0, 16).Select(_ => r.ReadSingle()).ToArray();
                    int groups = r.ReadInt32();
                    for (int g = 0; g < groups; g++)
                    {
                        var faces = new List<float[][]>();
                        int n = r.ReadInt32();
                        for (int f = 0; f < n; f++)
                        {
                            r.ReadBytes(16);
                            faces.Add(Enumerable.Range(0, r.ReadInt32()).Select(_ => new[] { r.ReadSingle(), r.ReadSingle(), r.ReadSingle() }).ToArray());
                        }
                        solid.Groups.Add(faces);
                    }
                    // A later solid with the same name replaces an earlier one.
                    result[solid.Name] = solid;
                }
                // Fails unless the parse ended exactly at the end of the file, so any field added
                // to or dropped from the layout shows up here.
                Xunit.Assert.Equal(r.BaseStream.Length, r.BaseStream.Position);
            }
            return result;
        }

        /// <summary>Runs a console program's Main as its command line would.</summary>
        public static void RunMain(System.Type anyTypeOfProgram, params string[] args)
        {
            // Invoke passes the args array as Main's one parameter; a Main declared without
            // parameters would throw TargetParameterCountException, and an exception thrown inside
            // Main arrives wrapped in TargetInvocationException.
            var main = anyTypeOfProgram.Assembly.EntryPoint;
            main.Invoke(null, new object[] { args });
        }
    }
}
