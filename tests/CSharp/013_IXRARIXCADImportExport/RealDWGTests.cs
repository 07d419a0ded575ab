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
        string dir = Path.Combine(Path.GetTempPath(), "cad013 " + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
        Directory.CreateDirectory(dir);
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
        Assert.Equal(360, arcs[0].EndAngle - arcs[0].StartAngle);
        Assert.Equal(90, Math.Round(arcs[1].EndAngle, 6));
        Assert.Equal(36, Math.Round(arcs[1].Basepoint.Y, 6));
        Text text = Assert.Single(back.GetAllType<Text>());
        Assert.Equal("Lobby", text.Content);
        Assert.Equal(Text.HAlign.Center, text.HorizontalAlignment);
        Assert.Equal("Walls", back.Layers.FindLayer(text.Layer).Name);
    }
}
