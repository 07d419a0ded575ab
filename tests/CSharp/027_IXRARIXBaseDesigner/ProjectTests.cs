/*
 * Tests saving and opening a project. A project with a luminaire, a room and a product insert is
 * saved with SaveProject and the design manager. It is then opened into a fresh Project, and the
 * catalog, room label, room products and quantities are checked again. Another test removes the
 * USB wire and regenerates the symbols to bring it back. A third serves a spec sheet from a local
 * HttpListener and checks that it was stored and linked to the product.
 */
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.Information;
using IXRARIX.BaseDesigner.Products;
using IXRARIX.Project;
using Xunit;

namespace CYRINO.Tests.BaseDesigner
{
    [Collection("IXRARIX.BaseDesigner")]
    public class ProjectTests
    {
        static Vector3 V(double x, double y) => new Vector3(x, y, 0);

        [Fact]
        public void ProjectAndDesignSaveAndOpenAgain()
        {
            string root = TestProject.NewFolder();
            Project project = TestProject.Create(root);
            var layout = TestProject.AddLayout(project, 5, 55);
            Product lum = project.ProductSchedule.AddNewScheduleItem(project.ProductSchedule.CreateLuminaire("B"));
            lum.Catalog = "LED-1";
            layout.EntManager.CreateRoom(new[] { V(0, 0), V(10, 0), V(10, 10), V(0, 10) }, "Lobby");
            layout.EntManager.AddProductLocation(new Vector3(5, 5, 9), lum);
            // The paths below are built by string concatenation, so this path must end with a
            // separator.
            string scratch = project.Properties.ProjectDataPath;
            project.SaveProject(scratch, false, null);
            Assert.True(layout.designManager.Save(layout.DesignerDataPath, layout));
            // Each listed file must exist after the save, and the file name is given as the
            // failure message.
            foreach (string f in new[] { "connections.bin", "zones.bin", "sooData.bin", "displayID.bin", "products/products.bin" })
                Assert.True(File.Exists(scratch + f), f);

            // A second Project on the same root folder reopens what was saved, so nothing is
            // carried over in memory.
            Project opened = TestProject.Create(root);
            opened.OpenProject(scratch, false, null);
            // The same numbers as before (5, 55) lead to the same designer data path, where the
            // design was saved.
            var layout2 = TestProject.AddLayout(opened, 5, 55);
            // The design XML is opened first and the entities after it.
            Assert.True(layout2.designManager.OpenXML(layout2.DesignerDataPath, layout2));
            Assert.True(layout2.designManager.OpenEntities(layout2.DesignerDataPath, layout2));

            Assert.Equal("LED-1", opened.ProductSchedule.GetSchedule(Product.ObjectType.Luminaire).Single().Catalog);
            Room room = layout2.EntManager.GetRooms().Single();
            Assert.Equal("Lobby", room.Label);
            Assert.Single(layout2.EntManager.GetRoomProducts(room));
            Assert.Equal(1, opened.ProductSchedule.GetProjectQuantities(opened.Designs, true, true, false, false).Single().Quantity);
        }

        [Fact]
        public void RegeneratingSymbolsPutsBackAMissingWire()
        {
            Project project = TestProject.Create(TestProject.NewFolder());
            ProductManager pm = project.ProductSchedule;
            // Exactly one USB wire must come back after the regeneration.
            pm.RemoveProductFromSchedule(pm.GetSchedule(Product.ObjectType.Wire).Single(w => w.Label == "USB"));
            pm.RegenerateAllSymbols();
            Assert.Single(pm.GetSchedule(Product.ObjectType.Wire), w => w.Label == "USB");
        }

        [Fact]
        public void LinkedSpecSheetIsDownloadedFromTheWeb()
        {
            Project project = TestProject.Create(TestProject.NewFolder());
            Product control = project.ProductSchedule.AddNewScheduleItem(project.ProductSchedule.CreateControl("C"));
            control.Catalog = "NCM 9";
            control.DataPath = "ncm9/";

            // Listening on port 0 lets the system pick a free port. It is then released so that
            // HttpListener can use the same number.
            var port = new TcpListener(IPAddress.Loopback, 0);
            port.Start();
            string prefix = "http://127.0.0.1:" + ((IPEndPoint)port.LocalEndpoint).Port + "/";
            port.Stop();
            using (var http = new HttpListener())
            {
                http.Prefixes.Add(prefix);
                http.Start();
                // The background task answers exactly one request, with a small body that starts
                // like a PDF.
                Task.Run(() =>
                {
                    var ctx = http.GetContext();
                    byte[] body = Encoding.ASCII.GetBytes("%PDF-1.4 spec");
                    ctx.Response.OutputStream.Write(body, 0, body.Length);
                    ctx.Response.Close();
                });
                var doc = new ProductWebDocument { URL = prefix + "ncm9.pdf", Filename = "ncm9.pdf" };
                // The download runs inside the using block, while the listener is still serving.
                Assert.True(project.ProductSchedule.SetLinkedSpecSheet(control, doc));
            }

            // The sheet is stored under CommonProductsPath, then the product's DataPath, then the
            // document's Filename.
            Assert.Equal("%PDF-1.4 spec", File.ReadAllText(project.Properties.CommonProductsPath + "ncm9/ncm9.pdf"));
            Assert.Equal("ncm9.pdf", control.SpecSheetFile);
            Assert.True(project.ProductSchedule.ProductHasSpecSheetSelected(control));
            Assert.NotNull(project.ProductSchedule.GetThumbnail(control.ID));
        }
    }
}
