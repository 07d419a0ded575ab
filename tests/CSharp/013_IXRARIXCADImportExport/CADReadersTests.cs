/*
 * Exercises the CAD import and export classes on files built by hand. The first test exports a
 * two-item product schedule with AGILEExport and reads the XML back. The next three write a Visual
 * binary file field by field with BinaryWriter, read it with VisualBinReader or
 * VisualIntermidiateBinReader into a fresh EntityManager, and check the layers, entities, rooms
 * and products that result. No field carries a tag, so adding, dropping or reordering one write
 * shifts every field after it. The last test covers FileHelper.RemoveAccents.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.EntityManager;
using IXRARIX.BaseDesigner.Information;
using IXRARIX.BaseDesigner.Products;
using IXRARIX.CADImportExport;
using IXRARIX.Project;
using Xunit;

public class CADReadersTests
{
    /// <summary>
    /// Writes a 4-byte int length and then the ASCII bytes, unlike BinaryWriter.Write(string),
    /// whose length prefix is 7-bit encoded; an empty string is just a zero length.
    /// </summary>
    static void Rle(BinaryWriter bw, string s) { bw.Write(s.Length); bw.Write(Encoding.ASCII.GetBytes(s)); }
    static void Pt(BinaryWriter bw, float x, float y) { bw.Write(x); bw.Write(y); bw.Write(0f); }
    /// <summary>
    /// The name holds a space and has no extension, so each reader gets a path with a space in it.
    /// </summary>
    static string TempFile() { return Path.Combine(Path.GetTempPath(), "cad013 " + Guid.NewGuid().ToString("N")); }

    [Fact]
    public void AgileExportWritesAQuoteLinePerScheduledProduct()
    {
        var project = new Project();
        var lum = new Product(0, Product.ObjectType.Luminaire, "A") { Catalog = "LUM-1", Manufacturer = "Maker" };
        lum.SetLuminaireProperties().VisualProductGUID = "G-1";
        project.ProductSchedule.AddNewScheduleItem(lum);
        project.ProductSchedule.AddNewScheduleItem(new Product(0, Product.ObjectType.Control, "C") { Catalog = "CTL-1", Manufacturer = "Maker" });
        string file = TempFile() + ".xml";

        // The XML is loaded and the file deleted before any assertion, so a failing check leaves
        // no file behind.
        Assert.True(new AGILEExport(file, project, true, true, false, ProductManager.SortingType.ByProduct, new List<Design>()).Export());

        XElement data = XDocument.Load(file).Root.Element("DATA");
        File.Delete(file);
        Assert.Equal("QUOTEHDR", data.Elements().First().Name.LocalName);
        // Lines are keyed by DESCRIPTION, which is expected to hold each product's Catalog;
        // ToDictionary throws on a repeated key, so the two catalogs must differ.
        var lines = data.Elements("QUOTELINE").ToDictionary(x => (string)x.Element("DESCRIPTION"));
        Assert.Equal(2, lines.Count);
        Assert.Equal("REG", (string)lines["LUM-1"].Element("LABELTYPE"));
        Assert.Equal("G-1", (string)lines["LUM-1"].Element("PHOTOMETRY_ID"));
        Assert.Equal("CTRL", (string)lines["CTL-1"].Element("DIVMFG"));
        Assert.Equal("Maker", (string)lines["CTL-1"].Element("MFG"));
    }

    [Fact]
    public void VisualBinReaderReadsLayersGeometryRoomsAndLuminaires()
    {
        string file = TempFile();
        using (var bw = new BinaryWriter(File.Create(file)))
        {
            bw.Write(1); bw.Write(1);                                           // version
            // The last int of a layer record is its child count, as the next test shows, where a 1
            // there is followed by a child record; here it is 0.
            bw.Write(1); bw.Write(5); Rle(bw, "Plan"); bw.Write(0x0000FF); bw.Write(1); bw.Write(1); bw.Write(0); // layer 5, red
            bw.Write(0);                                                        // arcs
            // Centre (1,1) and point (4,5) are 3 and 4 apart, so the radius is sqrt(9 + 16) = 5,
            // which the resulting Arc must report.
            bw.Write(1); bw.Write(5); bw.Write(0); bw.Write(1); bw.Write(0); Pt(bw, 1, 1); Pt(bw, 4, 5); Pt(bw, 0, 0); // circle r 5
            bw.Write(0);                                                        // polylines
            // Written with layer 0, yet like every entity here it is expected to end up on Plan.
            bw.Write(1); bw.Write(0); bw.Write(0); bw.Write(1); bw.Write(0); bw.Write(3); Pt(bw, 0, 0); Pt(bw, 2, 0); Pt(bw, 2, 2); // polygon on the root layer
            bw.Write(0);                                                        // texts
            bw.Write(1); bw.Write(0); bw.Write(5); bw.Write(0); Rle(bw, "Office"); bw.Write(0);   // room
            bw.Write(1); bw.Write(0); Rle(bw, "Floor"); bw.Write(0); bw.Write(4); Pt(bw, 0, 0); Pt(bw, 9, 0); Pt(bw, 9, 9); Pt(bw, 0, 9);
            bw.Write(1); bw.Write(7); Rle(bw, ""); bw.Write(0); bw.Write(0f); bw.Write(0);      // luminaire type
            Rle(bw, "A"); Rle(bw, "CAT-A"); Rle(bw, "Downlight"); Rle(bw, ""); Rle(bw, "Maker"); bw.Write(1);
            bw.Write(8); Rle(bw, "CAT-A"); Rle(bw, "Downlight"); Rle(bw, ""); Rle(bw, "Maker"); bw.Write(0f); bw.Write(0f);
            bw.Write(0); Rle(bw, ""); Rle(bw, ""); Rle(bw, "G-7"); Rle(bw, "shape"); bw.Write(0);
            bw.Write(1); bw.Write(0); bw.Write(5); bw.Write(0); bw.Write(1); Rle(bw, ""); bw.Write(0); // luminaire location
            Pt(bw, 0, 0); bw.Write(0f); Pt(bw, 1, 0); Pt(bw, 0, 1); Pt(bw, 0, 0);
            // The expected basepoint X of 3 comes from this point, not from the (0,0) written just
            // before it.
            bw.Write(1); Pt(bw, 3, 4); Pt(bw, 1, 0); Pt(bw, 0, 1); Pt(bw, 0, 0); bw.Write(1);
        }
        var project = new Project();
        var em = new EntityManager(project.ProductSchedule);

        List<Entity> ents = new VisualBinReader(Path.GetDirectoryName(file) + Path.DirectorySeparatorChar, Path.GetFileName(file), em, project).Read();
        File.Delete(file);

        Layer plan = em.Layers.FindLayer("Plan");
        Assert.Equal("Visual File", plan.Parent.Name);
        Assert.Equal(Color.Red.ToArgb(), plan.Color.ToArgb());
        Assert.True(ents.All(e => e.Layer == plan.ID));
        Assert.Equal(5, Assert.Single(ents.OfType<Arc>()).Radius, 6);
        // The room is excluded so that Single finds the one polygon, which must come back closed.
        Assert.True(ents.OfType<Polyline>().Single(p => !(p is Room)).Closed);
        Assert.Equal("Visual Room: Office", Assert.Single(em.GetAllType<Room>()).Label);
        Product type = Assert.Single(project.ProductSchedule.GetSchedule(Product.ObjectType.Luminaire));
        Assert.Equal("CAT-A", type.Catalog);
        Assert.Equal("G-7", type.GetProperty<LuminaireProperties>().VisualProductGUID);
        ProductInsert loc = Assert.Single(em.GetProductsByProductID(type.ID));
        Assert.Equal(3, loc.Basepoint.X, 6);
    }

    [Fact]
    public void VisualBinReaderMapsEntitiesOnGrandchildLayers()
    {
        string file = TempFile();
        using (var bw = new BinaryWriter(File.Create(file)))
        {
            bw.Write(1); bw.Write(1);                                           // version
            // Three layers nest Plan (5), Walls (6) and Doors (7); each record ends in its child
            // count, and the child record follows directly.
            bw.Write(1); bw.Write(5); Rle(bw, "Plan"); bw.Write(0); bw.Write(1); bw.Write(1); bw.Write(1); // layer 5, one child
            bw.Write(6); Rle(bw, "Walls"); bw.Write(0); bw.Write(1); bw.Write(1); bw.Write(1);            // layer 6, one child
            bw.Write(7); Rle(bw, "Doors"); bw.Write(0); bw.Write(1); bw.Write(1); bw.Write(0);            // layer 7
            bw.Write(0); bw.Write(0);                                           // arcs, circles
            // The only entity is a two-point polyline on file layer 7, and it must map to the
            // Doors layer's own ID.
            bw.Write(1); bw.Write(7); bw.Write(0); bw.Write(1); bw.Write(0); bw.Write(2); Pt(bw, 0, 0); Pt(bw, 3, 0); // polyline on layer 7
            for (int i = 0; i < 5; i++) bw.Write(0);                            // polygons, texts, rooms, luminaire types, luminaires
        }
        var project = new Project();
        var em = new EntityManager(project.ProductSchedule);

        List<Entity> ents = new VisualBinReader(Path.GetDirectoryName(file) + Path.DirectorySeparatorChar, Path.GetFileName(file), em, project).Read();
        File.Delete(file);

        Layer doors = em.Layers.FindLayer("Doors");
        Assert.Equal("Walls", doors.Parent.Name);
        Assert.Equal(doors.ID, Assert.Single(ents).Layer);
    }

    [Fact]
    public void VisualIntermidiateBinReaderReadsLayersAndGeometry()
    {
        string file = TempFile();
        using (var bw = new BinaryWriter(File.Create(file)))
        {
            bw.Write(1); bw.Write(1);
            // Names here are an int length followed by UTF-8 bytes written raw, not through Rle.
            bw.Write(1); bw.Write(3); bw.Write(5); bw.Write(Encoding.UTF8.GetBytes("Walls")); bw.Write(-1); bw.Write(1); bw.Write(1); // layer 3
            bw.Write(1); bw.Write(4); bw.Write(4); bw.Write(Encoding.UTF8.GetBytes("Door")); bw.Write(0xFF0000); bw.Write(1); bw.Write(0); // hidden child, blue
            bw.Write(1); bw.Write(3); bw.Write(0); bw.Write(1); bw.Write(0); Pt(bw, 0, 0); Pt(bw, 0, 0); Pt(bw, 1, 1); bw.Write(2); Pt(bw, 1, 0); Pt(bw, 0, 1); // arc
            // Centre (2,2) and point (2,5) give radius 3; this is the single Arc the test expects,
            // and it must land on Door.
            bw.Write(1); bw.Write(4); bw.Write(0); bw.Write(1); bw.Write(0); Pt(bw, 2, 2); Pt(bw, 2, 5); Pt(bw, 0, 0); // circle r 3
            bw.Write(0);
            bw.Write(1); bw.Write(3); bw.Write(0); bw.Write(1); bw.Write(0); bw.Write(3); Pt(bw, 0, 0); Pt(bw, 4, 0); Pt(bw, 4, 4); // polygon
        }
        var em = new EntityManager();

        // This reader takes the full path, whereas VisualBinReader takes a folder ending in a
        // separator plus a file name.
        List<Entity> ents = new VisualIntermidiateBinReader(file, em).Read();
        File.Delete(file);

        Layer walls = em.Layers.FindLayer("Walls"), door = em.Layers.FindLayer("Door");
        Assert.Same(walls, door.Parent);
        Assert.Equal(3, Assert.Single(ents.OfType<Arc>()).Radius, 6);
        Assert.Equal(door.ID, ents.OfType<Arc>().Single().Layer);
        // Order matters here: the open polyline must come before the closed polygon, which is
        // written last.
        Assert.Equal(new[] { false, true }, ents.OfType<Polyline>().Select(p => p.Closed));
        Assert.True(ents.OfType<Polyline>().All(p => p.Layer == walls.ID));
    }

    [Fact]
    public void RemoveAccentsKeepsTheBaseLetters()
    {
        // Only the accents go: é becomes e and ü becomes u, while spaces, case and the .dwg
        // extension stay.
        Assert.Equal("Cafe Munchen plan.dwg", FileHelper.RemoveAccents("Café München plan.dwg"));
    }
}
