/*
 * Runs the cloud service clients against a local CloudHost. The class fixture starts one host for
 * the whole test class on a free loopback port. Each test passes its body to Run, which writes an
 * app config naming the service URLs and executes the body in a new AppDomain, so the clients read
 * those URLs and no static state carries over from an earlier test. Results are checked inside the
 * body; calls that only leave a trace on the server are checked afterwards through WaitRecord,
 * which polls the host's record list.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using CloudServer;
using IXRARIX.CloudServices;
using IXRARIX.CloudServices.VisualPublicProdData;
using IXRARIX.CloudServices.VisualServices;
using Xunit;

namespace CYRINO.Tests.CloudServices
{
    /// <summary>
    /// Starts the CloudServer stand-in on 127.0.0.1 and runs the clients in an AppDomain whose
    /// app config points ProductDataServiceURL / VisualServicesURL at it.
    /// </summary>
    public sealed class CloudServerFixture : IDisposable
    {
        /// <summary>
        /// One host serves every test in the class, so its records build up across tests; each test
        /// waits on strings only it produces, such as app 7 user 3.
        /// </summary>
        public readonly CloudHost Host;
        private readonly string records = Path.Combine(Path.GetTempPath(), "cloud017_" + Guid.NewGuid().ToString("N"));

        public CloudServerFixture()
        {
            // Binding to port 0 lets the OS pick a free port, and the listener is stopped at once
            // so that the host can take that port.
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            int port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            Host = new CloudHost(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CloudServerData"), records);
            Host.Start(port);
        }

        /// <summary>Runs body in a fresh AppDomain configured with the given service URLs.</summary>
        public void Run(CrossAppDomainDelegate body, string productDataURL = null, string visualServicesURL = null)
        {
            // Each run gets its own config file in the records folder; CreateDirectory does
            // nothing once the folder exists.
            string config = Path.Combine(records, Guid.NewGuid().ToString("N") + ".config");
            Directory.CreateDirectory(records);
            File.WriteAllText(config, "<?xml version=\"1.0\"?><configuration><appSettings>" +
                "<add key=\"ProductDataServiceURL\" value=\"" + (productDataURL ?? Host.ProductDataURL) + "\"/>" +
                "<add key=\"VisualServicesURL\" value=\"" + (visualServicesURL ?? Host.VisualServicesURL) + "\"/>" +
                "</appSettings></configuration>");
            // ApplicationBase is the test directory, so the new domain loads the same assemblies,
            // and ConfigurationFile makes its appSettings come from the file just written.
            var setup = new AppDomainSetup { ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, ConfigurationFile = config };
            var domain = AppDomain.CreateDomain("cloud017", null, setup);
            // The delegate itself crosses into the new domain, so the bodies below capture no test
            // locals and build what they use; Unload runs even when the body throws.
            try { domain.DoCallBack(body); }
            finally { AppDomain.Unload(domain); }
        }

        public bool WaitRecord(string text)
        {
            // Polls up to 100 times at 50 ms, about 5 seconds, and returns true as soon as any
            // record contains the text; the list is scanned under a lock on itself.
            for (int i = 0; i < 100; i++)
            {
                lock (Host.Records) if (Host.Records.Any(r => r.Contains(text))) return true;
                Thread.Sleep(50);
            }
            return false;
        }

        public void Dispose()
        {
            Host.Dispose();
            // An IOException from deleting the records folder is ignored.
            try { Directory.Delete(records, true); } catch (IOException) { }
        }
    }

    public class CloudServicesTests : IClassFixture<CloudServerFixture>
    {
        private readonly CloudServerFixture fx;
        public CloudServicesTests(CloudServerFixture fx) { this.fx = fx; }

        [Fact]
        public void ProductDataClient_ListsBrands_FetchesPhotometryAndZip()
        {
            fx.Run(() =>
            {
                var c = new ProductDataClient(ProductDataClient.dataModes.cloud);
                Assert.True(c.HasCloudConnection());
                Assert.Equal(new[] { "ALP", "BET" }, c.GetBrands().Select(b => b.Acronym));
                var page = c.GetBrandWithWebpages("ALP").ProductGroups[0].ProductTypes[0].WebpageList[0];
                Assert.Equal("DL4", page.WebpageName);
                var byId = c.GetPhotometryFileByID(1001, "ALP", "");
                Assert.StartsWith("IESNA:LM-63", Encoding.ASCII.GetString(byId.FileBlob));
                Assert.Equal(byId.Catalog, c.GetPhotometryFileByGUID(byId.PhotometryGUID).Catalog);
                Assert.Equal(page.WebpageID, c.GetProductImages("ALP").First().SeriesID);
                byte[] zip = c.wsClient.GetProductZipFile("ALP", "Downlights", "DL4", "zip");
                // A ZIP archive starts with the bytes PK.
                Assert.Equal("PK", Encoding.ASCII.GetString(zip, 0, 2));

                // The option and preview lookups answer through their events.
                var done = new ManualResetEvent(false);
                string group = null, series = null;
                // The handler appends the value count to the first group's name, so "CCT2" below
                // means a group "CCT" holding 2 values.
                c.OptionValuesChanged += list => { group = list[0].GroupName + list[0].Values.Count; done.Set(); };
                c.StartOptionValueLookup("ALP", "DL4");
                Assert.True(done.WaitOne(20000));
                // Reset before the second lookup, otherwise the signal left by the first would
                // satisfy the next wait at once.
                done.Reset();
                c.WebpageChanged += s => { series = s.SeriesName; done.Set(); };
                c.StartWebpagePreview("ALP", "DL4");
                Assert.True(done.WaitOne(20000));
                Assert.Equal("CCT2", group);
                Assert.Equal("DL4", series);
            });
        }

        [Fact]
        public void WsClient_AnswersPageDocumentListAndImageOperations()
        {
            fx.Run(() =>
            {
                var ws = new ProductDataClient(ProductDataClient.dataModes.cloud).wsClient;
                const string key = "k";
                Assert.Equal("Downlights", ws.GetBrandProductTypes("ALP", "", "", key)[0].ProductTypes[0].ProductType);
                Assert.Equal(new[] { "DL4", "DL6" }, ws.SearchWebpagesAsync("", null, "downlight", 10, key).Result.Body.SearchWebpagesResult.Select(p => p.WebpageName));
                Assert.Equal(101, ws.GetWebpageByNomenclature("ALP", "DL4", key).WebpageID);
                Assert.Equal("AR1", ws.GetWebpageByID("BET", 201, key).WebpageName);
                Assert.Equal("DL4.pdf", ws.GetDocumentsByNomenclature("ALP", "DL4", docTypes.SPEC_SHEET, key)[0].Filename);
                var list = ws.GetPhotometryListAsync(101, new ArrayOfOptionValue(), "", 100, SortOrderTypes.catalogASC, key).Result.Body.GetPhotometryListResult;
                Assert.Equal("DL4-30K", list.Single().Catalog);
                Assert.Equal("DIM-1", ws.GetControl(ws.GetControlsList(101, null, "", 10, SortOrderTypes.defaultSortOrder, key)[0].ControlID, false, key).Catalog);
                Assert.Equal(0x89, ws.GetProductImageAsync(0, 201, 64, key).Result.Body.GetProductImageResult[0]);
            });
        }

        [Fact]
        public void SendApplicationError_Unhandled_EndsTheSession()
        {
            fx.Run(() =>
            {
                var state = new ApplicationState();
                var session = state.StartApplicationSession(8, 0, "1.0", "");
                // With the last argument false the session is expected to end, so a new Start
                // succeeds, whereas in the last test a Start on an open session returns null.
                Assert.NotNull(state.SendApplicationError(session.SessionID, "crash", new Exception("x"), "test", "", false));
                Assert.NotNull(state.StartApplicationSession(8, 0, "1.0", ""));
            });
        }

        [Fact]
        public void HasCloudConnection_IsFalse_WhenTheServiceCannotBeReached()
        {
            // The port is taken from the OS and released at once, so the URL built from it is
            // expected to find no listener.
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            string closed = "http://127.0.0.1:" + ((IPEndPoint)l.LocalEndpoint).Port + "/services/VisualPublicProductData.asmx";
            l.Stop();
            // The URL is passed to Run as productDataURL rather than captured, and the visual
            // services URL still defaults to the host.
            fx.Run(() => Assert.False(new ProductDataClient(ProductDataClient.dataModes.cloud).HasCloudConnection()), closed);
        }

        [Fact]
        public void ApplicationState_SessionLogsProjectErrorAndUpload_ReachTheServer()
        {
            fx.Run(() =>
            {
                var state = new ApplicationState();
                var session = state.StartApplicationSession(7, 3, "1.0", "host info");
                Assert.True(session.SessionID > 0);
                Assert.Null(state.StartApplicationSession(7, 3, "1.0", ""));
                state.AddLogEntry("opened", "p=1", "Browse");
                state.PushLogEntries();
                state.SendProjectUpdates(5, "Hall", Path.Combine("jobs", "Hall.prj"), new List<luminaireItem> { new luminaireItem { Catalog = "DL4-30K", Quantity = 2 } }, new List<IXRARIX.CloudServices.VisualServices.controlItem>());
                var err = state.SendApplicationError(session.SessionID, "boom", new Exception("inner"), "test", "info", true);
                Assert.Equal("The error has been recorded.", err.Message);
                Assert.True(VisualServicesClient.vsClient.UploadUserPhotometricFile(0, new byte[] { 1, 2, 3 }) > 0);
                state.EndApplicationSession();
            });
            // These checks run after the domain is unloaded, and the polling covers records that
            // reach the host some time after the calls return.
            Assert.True(fx.WaitRecord("app 7 user 3 version 1.0"));
            Assert.True(fx.WaitRecord("Browse opened p=1"));
            Assert.True(fx.WaitRecord("project: 5 Hall Hall items 1"));
            Assert.True(fx.WaitRecord("handled 1 boom | test | inner"));
            Assert.True(fx.WaitRecord("upload: "));
            Assert.True(fx.WaitRecord("session end: "));
        }
    }
}
