/*
 * Round-trips drawing entities through RealDWGExport and RealDWGImport, which reach the converter
 * named by the REALDWG_CONVERTER environment variable. The first test builds a line, a quarter
 * arc, a full circle and a text on one layer, exports them to DXF, imports the file back and
 * compares each entity. The second writes a small DXF by hand to check how colour indices become
 * colours.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.EntityManager;
using IXRARIX.CADImportExport;
using Xunit;

public class RealDWGTests
{
    [Fact]
    public void ExportThroughTheConverterAndImportBackGivesTheSameEntities()
    {
        // Each test gets a fresh temp folder whose name contains a space; it ends in a separator
        // because file names are appended to it by string concatenation.
        string dir = Path.Combine(Path.GetTempPath(), "cad013 " + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
        Directory.CreateDirectory(dir);
        // Points the variable at RealDWGConverter.exe in the test's base directory before any
        // export or import runs.
        Environment.SetEnvironmentVariable("REALDWG_CONVERTER", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RealDWGConverter.exe"));

        // Built the way 024's clsRealDWGExport fills it.
        var em = new EntityManager();
        em.SensorPatternMgr = new SensorPatternManager2(em, null);
        int walls = em.Layers.AddLayer("Walls", Color.Blue, Layer.ColorModes.ByEntity, Layer.Modes.Editable).ID;
        em.CreateLine(new[] { new Vector3(0, 0, 0), new Vector3(120, 0, 0), new Vector3(120, 60, 0) }, Color.Red, null, walls);
        em.CreateArc(new Vector3(24, 36, 0), 12, 0, 90, Color.Blue, null, walls);
        em.CreateArc(new Vector3(48, 48, 0), 6, 0, 360, Color.Black, null, walls);
        em.CreateText(new Vector3(60, 12, 0), "Lobby", Color.Black, 12f, Text.HAlign.Center, Text.VAlign.Center, walls);

        Assert.True(new RealDWGExport().RealDWGExportFile(dir + "plan.dxf", dir, em, null, "2.11.0", 1));
        Assert.Contains("Lobby", File.ReadAllText(dir + "plan.dxf"));
        Assert.Single(Directory.GetFiles(dir)); // the intermediate .bin is gone

        EntityManager back = new RealDWGImport().RealDWGImportFile(dir + "plan.dxf", dir, 1.0);
        Directory.Delete(dir, true);

        // The DXF names its units (feet) and the geometry file is in inches: every length comes back as it was.
        Polyline line = Assert.Single(back.GetAllType<Polyline>());
        Assert.Equal(new[] { 0.0, 120, 120 }, line.Vertices.Select(v => Math.Round(v.X, 6)));
        Assert.Equal(Color.Red.ToArgb(), line.Color.ToArgb());
        Arc[] arcs = back.GetAllType<Arc>().OrderBy(a => a.Radius).ToArray();
        Assert.Equal(new[] { 6.0, 12 }, arcs.Select(a => Math.Round(a.Radius, 6)));
        // The full circle keeps a 360° span, and the quarter arc keeps its 90° end and its
        // centre's y of 36.
        Assert.Equal(360, arcs[0].EndAngle - arcs[0].StartAngle);
        Assert.Equal(90, Math.Round(arcs[1].EndAngle, 6));
        Assert.Equal(36, Math.Round(arcs[1].Basepoint.Y, 6));
        Text text = Assert.Single(back.GetAllType<Text>());
        Assert.Equal("Lobby", text.Content);
        Assert.Equal(Text.HAlign.Center, text.HorizontalAlignment);
        Assert.Equal("Walls", back.Layers.FindLayer(text.Layer).Name);
    }

    [Fact]
    public void StandardColourIndicesImportAsTheirColours()
    {
        string dir = Path.Combine(Path.GetTempPath(), "cad013 " + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
        Directory.CreateDirectory(dir);
        Environment.SetEnvironmentVariable("REALDWG_CONVERTER", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RealDWGConverter.exe"));
        // Builds one DXF LINE: group 8 is the layer, 62 the colour index, 10/20 the start and
        // 11/21 the end, so each line runs from (0,y) to (9,y).
        string Line(int aci, int y) => $"0\nLINE\n8\nL\n62\n{aci}\n10\n0\n20\n{y}\n11\n9\n21\n{y}\n";
        // A minimal DXF: a TABLES section gives layer L colour 30, then four lines at y 1 to 4
        // carry indices 10, 28, 240 and 256, where 256 is the DXF index for ByLayer.
        File.WriteAllText(dir + "aci.dxf", "0\nSECTION\n2\nTABLES\n0\nLAYER\n2\nL\n62\n30\n70\n0\n0\nENDSEC\n0\nSECTION\n2\nENTITIES\n"
            + Line(10, 1) + Line(28, 2) + Line(240, 3) + Line(256, 4) + "0\nENDSEC\n0\nEOF\n");

        EntityManager back = new RealDWGImport().RealDWGImportFile(dir + "aci.dxf", dir, 1.0);
        Directory.Delete(dir, true);

        // 10 red, 28 dark brown, 240 red with some blue; the last takes its layer's 30, orange
        Assert.Equal(new[] { Color.FromArgb(255, 0, 0), Color.FromArgb(38, 9, 0), Color.FromArgb(255, 0, 63), Color.FromArgb(255, 127, 0) }.Select(c => c.ToArgb()),
            back.GetAllType<Polyline>().OrderBy(l => l.Vertices[0].Y).Select(l => l.Color.ToArgb()));
    }
}
