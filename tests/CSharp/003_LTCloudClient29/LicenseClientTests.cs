/*
 * Runs the licence client against two local HTTP endpoints and checks what it reports in many
 * situations: first use, beta, trial, fixed, cloud and controls licences, server refusals and
 * outages, plus login, profile, web-licence, version, licence-file and migration calls. The class
 * shares one LicenseServerFixture. That fixture starts LicenseHost and a second listener that
 * answers each request with a SOAP server fault. Run executes each body in a new AppDomain whose
 * config file points LicenseServiceURL at one of these two endpoints. Inside a body, Dir gives
 * that run's empty data folder, and Store and Check build on it; WaitForm and Click drive forms
 * shown by the asynchronous calls.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Windows.Forms;
using IXRARIX.BaseDesigner;
using LicenseServer;
using LT_Cloud_Base;
using LT_Cloud_Client29;
using Xunit;
using License = LT_Cloud_Base.License;

namespace CYRINO.Tests.LTCloudClient29
{
    /// <summary>
    /// Starts the refusing licence-server stand-in (and an outage server) on 127.0.0.1; each test body runs in an
    /// AppDomain whose config points LicenseServiceURL at one of them, with a fresh data folder in GetData("dir").
    /// </summary>
    public sealed class LicenseServerFixture : IDisposable
    {
        /// <summary>
        /// Started on a free loopback port in the constructor and disposed in Dispose; Run writes
        /// its URL into the config unless serverDown is set.
        /// </summary>
        public readonly LicenseHost Host = new LicenseHost();
        /// <summary>
        /// Answers on outageURL; closing it in Dispose makes the pending GetContext throw, which
        /// ends the responder thread.
        /// </summary>
        private readonly HttpListener outage = new HttpListener();
        private readonly string outageURL;
        /// <summary>
        /// Each fixture gets one folder under the temp path, and every run's data folder and config
        /// file go inside it, so Dispose can remove them all with one delete.
        /// </summary>
        private readonly string root = Path.Combine(Path.GetTempPath(), "lic003-" + Guid.NewGuid().ToString("N"));

        public LicenseServerFixture()
        {
            Host.Start(FreePort());
            // A server outage as the validators detect it: every call ends in the SOAP fault "Internal server error".
            outageURL = "http://127.0.0.1:" + FreePort() + "/";
            // HttpListener prefixes must end in a slash. The prefix is registered before Start so
            // the listener already accepts requests when the first body runs.
            outage.Prefixes.Add(outageURL);
            outage.Start();
            // The responder runs on a background thread, so a GetContext that is still blocked
            // never keeps the process alive. It serves requests one at a time, in the order they
            // arrive.
            new Thread(() =>
            {
                // The fault body is encoded once and written unchanged into every response.
                byte[] fault = System.Text.Encoding.UTF8.GetBytes("<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">" +
                    "<soap:Body><soap:Fault><faultcode>soap:Server</faultcode><faultstring>Internal server error</faultstring></soap:Fault></soap:Body></soap:Envelope>");
                try
                {
                    while (true)
                    {
                        var c = outage.GetContext();
                        // Status 500 with a text/xml body is how a SOAP 1.1 server reports a
                        // fault, so a SOAP client can read the fault from the body instead of
                        // getting a bare HTTP error.
                        c.Response.StatusCode = 500;
                        c.Response.ContentType = "text/xml; charset=utf-8";
                        c.Response.OutputStream.Write(fault, 0, fault.Length);
                        // Closing the response sends it and frees the connection before the loop
                        // waits for the next request.
                        c.Response.Close();
                    }
                }
                catch (Exception) { }
            }) { IsBackground = true }.Start();
        }

        /// <summary>
        /// Binds to port 0 so the OS picks a free loopback port, reads which port it got, then
        /// releases it for the caller to bind.
        /// </summary>
        private static int FreePort()
        {
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            int port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            return port;
        }

        /// <summary>
        /// Gives each call its own data folder and config file, so no body sees another body's
        /// licence files. The domain is unloaded in finally, even when the body fails, and the
        /// failure reaches the caller through Guarded.
        /// </summary>
        public void Run(CrossAppDomainDelegate body, bool serverDown = false)
        {
            string dir = Path.Combine(root, Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string config = Path.Combine(root, Guid.NewGuid().ToString("N") + ".config");
            // The config holds only LicenseServiceURL; serverDown = true sends the client to the
            // fault-only listener.
            File.WriteAllText(config, "<?xml version=\"1.0\"?><configuration><appSettings><add key=\"LicenseServiceURL\" value=\"" +
                (serverDown ? outageURL : Host.URL) + "\"/></appSettings></configuration>");
            // Sharing the base directory lets the new domain load the same assemblies as this one;
            // only the config file differs.
            var setup = new AppDomainSetup { ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, ConfigurationFile = config };
            var domain = AppDomain.CreateDomain("lic003", null, setup);
            // Set before DoCallBack, because Dir reads this value inside the body.
            domain.SetData("dir", dir);
            try { domain.DoCallBack(new Guarded { Body = body }.Call); }
            finally { AppDomain.Unload(domain); }
        }

        /// <summary>Carries a failure of the body back as a plain (serializable) exception.</summary>
        [Serializable]
        private class Guarded
        {
            public CrossAppDomainDelegate Body;
            /// <summary>
            /// The rethrown message keeps the original exception's type name, a colon and its
            /// message, so an assertion failure is still readable on the caller's side.
            /// </summary>
            public void Call()
            {
                try { Body(); }
                catch (Exception e) { throw new Exception(e.GetType().Name + ": " + e.Message); }
            }
        }

        /// <summary>
        /// Stops both servers before removing the folder. An IOException on delete, for example
        /// from a file still held open, is ignored so that cleanup never fails the run.
        /// </summary>
        public void Dispose()
        {
            Host.Dispose();
            outage.Close();
            try { Directory.Delete(root, true); } catch (IOException) { }
        }
    }

    /// <summary>
    /// Each fact hands its body to fx.Run; the facts with serverDown: true talk to the fault-only
    /// listener, and the rest talk to LicenseHost.
    /// </summary>
    public class LicenseClientTests : IClassFixture<LicenseServerFixture>
    {
        private readonly LicenseServerFixture fx;
        public LicenseClientTests(LicenseServerFixture fx) { this.fx = fx; }

        /// <summary>
        /// Only domains created by Run have "dir" set, so this value is meaningful only inside a
        /// body passed to Run.
        /// </summary>
        private static string Dir => (string)AppDomain.CurrentDomain.GetData("dir");

        /// <summary>The test's own licence state, stored through the part's own save.</summary>
        private static void Store(License lic) { new UserLogin_Client(Dir).SaveLicenseFile(lic, Dir); }

        /// <summary>
        /// A synchronous licence check for version 1.0 against the current run's folder, with beta
        /// passed through unchanged.
        /// </summary>
        private static UserLogin_Client.LicenseResult Check(string product, bool beta = false) =>
            new UserLogin_Client(Dir).HasValidLicense(product, "1.0", beta, true, Dir);

        [Fact]
        public void HasValidLicense_FirstUse_CreatesSerialAndAsksForLogin()
        {
            fx.Run(() =>
            {
                // On an empty folder the check returns ConnectionError and asks for login. The
                // serial is the product code, e.g. 54, followed by twelve digits, each from 1 to
                // 8. Both License.lic and license.xml exist afterwards.
                var res = Check("54");
                Assert.True(res.ShowLogin);
                Assert.Equal(License.licenseResults.ConnectionError, res.License.Result);
                Assert.Matches("^54[1-8]{12}$", res.License.SerialNumber);
                Assert.True(File.Exists(Path.Combine(Dir, "License.lic")));
                Assert.True(File.Exists(Path.Combine(Dir, "license.xml")));
            });
        }

        [Fact]
        public void HasValidLicense_Async_BetaRefused_PromptThenLoginRefused_RaisesLicenseChanged()
        {
            fx.Run(() =>
            {
                var client = new LicenseManagerCOMClient();
                // These are written by the driver thread and by the event handler, and read only
                // after done is signalled.
                string changed = null, prompt = null, shown = null;
                var done = new ManualResetEvent(false);
                client.LicenseChanged += xml => { changed = xml; done.Set(); };
                // Plays the user's part: it answers the prompt with Login, submits credentials,
                // records the refusal text from lblStatus, then cancels the login form.
                var driver = new Thread(() =>
                {
                    var p = WaitForm("frmPrompt");
                    // Controls belong to the thread that created the form, so reads and clicks go
                    // through Invoke on that form.
                    p.Invoke(new Action(() => { prompt = p.Controls.Find("lblMessage", true)[0].Text; Click(p, "btnLogin"); }));
                    var f = WaitForm("frmLogIn");
                    f.Invoke(new Action(() =>
                    {
                        f.Controls.Find("txtEmail", true)[0].Text = "user@example.com";
                        f.Controls.Find("txtPassword", true)[0].Text = "secret";
                        Click(f, "btnLogin");
                        shown = f.Controls.Find("lblStatus", true)[0].Text;
                        Click(f, "btnCancel");
                    }));
                });
                // Started before the call so that it is already polling when the prompt appears.
                driver.Start();
                // Only a non-empty return value is required; the final licence arrives later
                // through LicenseChanged, as an encrypted XML string.
                Assert.NotEmpty(client.HasValidLicense_Async("54", "1.0", true, true, IntPtr.Zero, Dir));
                // The 30-second cap keeps a missing event from hanging the run, and it matches
                // WaitForm's limit of about 30 seconds.
                Assert.True(done.WaitOne(30000));
                Assert.EndsWith(RefusingService.LicenseRefused, prompt);
                Assert.Equal(RefusingService.LoginRefused, shown);
                var lic = new License();
                // The event payload is decrypted with BaseEncrytion and parsed back into a License
                // before its fields are checked.
                lic.FromXML(new BaseEncrytion().FromEncryptedString(changed));
                Assert.Equal(License.licenseResults.LicenseNotFound, lic.Result);
                // Beta matches the beta flag passed to HasValidLicense_Async.
                Assert.Equal(License.licenseTypes.Beta, lic.LicenseType);
            });
        }

        [Fact]
        public void HasValidLicense_Async_CheckThrows_DoesNotEndValid()
        {
            fx.Run(() =>
            {
                // A licence file that decrypts but holds no licence: the check throws on the worker.
                new BaseEncrytion().ToEncryptedFile("damaged", Path.Combine(Dir, "License.lic"));
                var client = new LicenseManagerCOMClient();
                string changed = null;
                var done = new ManualResetEvent(false);
                client.LicenseChanged += xml => { changed = xml; done.Set(); };
                // Dismisses the prompt with Cancel so that the asynchronous flow can go on and
                // raise LicenseChanged.
                new Thread(() => { var p = WaitForm("frmPrompt"); p.Invoke(new Action(() => Click(p, "btnCancel"))); }).Start();
                client.HasValidLicense_Async("54", "1.0", false, true, IntPtr.Zero, Dir);
                Assert.True(done.WaitOne(30000));
                var lic = new License();
                lic.FromXML(new BaseEncrytion().FromEncryptedString(changed));
                // Only Active is ruled out; any other result is accepted for a licence file that
                // holds no licence.
                Assert.NotEqual(License.licenseResults.Active, lic.Result);
            });
        }

        /// <summary>
        /// Finds the button anywhere in the form's control tree. A missing name throws from the [0]
        /// index and a control that is not a button throws from the cast. Callers run it through
        /// Invoke on the form's thread.
        /// </summary>
        private static void Click(Form f, string button) { ((Button)f.Controls.Find(button, true)[0]).PerformClick(); }

        /// <summary>
        /// Polls Application.OpenForms by type name every 100 ms, up to 300 times (about 30 s),
        /// then throws TimeoutException carrying the name. A form counts only once it is visible
        /// and has a handle, since Invoke needs the handle.
        /// </summary>
        private static Form WaitForm(string name)
        {
            for (int i = 0; i < 300; i++)
            {
                var f = Application.OpenForms.Cast<Form>().FirstOrDefault(x => x.GetType().Name == name && x.Visible && x.IsHandleCreated);
                if (f != null) return f;
                Thread.Sleep(100);
            }
            throw new TimeoutException(name);
        }

        [Fact]
        public void HasValidLicense_Beta_RefusedByServer_Prompts()
        {
            fx.Run(() =>
            {
                // A beta check against the refusing host leads to a prompt, and the server's
                // refusal text appears in the status message.
                var res = Check("54", beta: true);
                Assert.True(res.ShowPrompt);
                Assert.Equal(License.licenseResults.LicenseNotFound, res.License.Result);
                Assert.Contains(RefusingService.LicenseRefused, res.License.StatusMessage);
            });
        }

        [Fact]
        public void HasValidLicense_Controls_ServerDown_WithinGracePeriod_StaysActive()
        {
            fx.Run(() =>
            {
                // DeviceDate is two days back and the server returns only faults, yet the result
                // stays Active and the message reports that the grace period has started.
                Store(new License { ProductID = "94", DeviceDate = DateTime.Now.AddDays(-2).ToString() });
                var res = Check("94");
                Assert.Equal(License.licenseResults.Active, res.License.Result);
                Assert.False(res.ShowPrompt);
                Assert.Contains("Grace period started", res.License.StatusMessage);
            }, serverDown: true);
        }

        [Fact]
        public void HasValidLicense_Cloud_ServerDown_AfterGracePeriod_AsksForLogin()
        {
            fx.Run(() =>
            {
                // Same outage, but with a cloud licence whose DeviceDate is ten days back: the
                // result falls to ConnectionError and login is requested.
                Store(new License { ProductID = "54", LicenseType = License.licenseTypes.Cloud, LicenseNumber = "5412", DeviceDate = DateTime.Now.AddDays(-10).ToString() });
                var res = Check("54");
                Assert.Equal(License.licenseResults.ConnectionError, res.License.Result);
                Assert.True(res.ShowLogin);
                Assert.Contains("Grace period ended", res.License.StatusMessage);
            }, serverDown: true);
        }

        [Fact]
        public void HasValidLicense_Cloud_LicenseNumberOfOtherProduct_IsInvalid()
        {
            fx.Run(() =>
            {
                // 9412 does not belong to product 54; the expected message names 9 and 5, the
                // leading digits of 9412 and 54.
                Store(new License { ProductID = "54", LicenseType = License.licenseTypes.Cloud, LicenseNumber = "9412" });
                var res = Check("54");
                Assert.Equal(License.licenseResults.INVALID, res.License.Result);
                Assert.StartsWith("Product license number and product code do not match. 9 - 5", res.License.StatusMessage);
            });
        }

        [Fact]
        public void HasValidLicense_Fixed_FarFromExpiry_IsActiveOffline()
        {
            fx.Run(() =>
            {
                // With thirty days to expiry and the server down, the result is still Active and
                // neither prompt nor login is shown.
                Store(new License { ProductID = "54", Result = License.licenseResults.Active, LicenseType = License.licenseTypes.Fixed, DeviceDate = DateTime.Now.ToString(), ExpireDate = DateTime.Now.AddDays(30).ToString() });
                var res = Check("54");
                Assert.Equal(License.licenseResults.Active, res.License.Result);
                Assert.False(res.ShowPrompt || res.ShowLogin);
            }, serverDown: true);
        }

        [Fact]
        public void HasValidLicense_Fixed_NearExpiry_NotFoundOnServer()
        {
            fx.Run(() =>
            {
                // Unlike the far-from-expiry case, this runs against the refusing host: with ten
                // days left the result is INVALID, and the message says the fixed licence is not
                // on the server.
                Store(new License { ProductID = "54", LicenseType = License.licenseTypes.Fixed, DeviceDate = DateTime.Now.ToString(), ExpireDate = DateTime.Now.AddDays(10).ToString() });
                var res = Check("54");
                Assert.Equal(License.licenseResults.INVALID, res.License.Result);
                Assert.Equal("This fixed license was not found on the server.", res.License.StatusMessage);
            });
        }

        [Fact]
        public void HasValidLicense_Trial_RefusedByServer_Prompts()
        {
            fx.Run(() =>
            {
                // A trial whose ExpireDate was yesterday leads to a prompt, and the server's
                // refusal text becomes the whole status message.
                Store(new License { ProductID = "54", LicenseType = License.licenseTypes.Trial, DeviceDate = DateTime.Now.ToString(), ExpireDate = DateTime.Now.AddDays(-1).ToString() });
                var res = Check("54");
                Assert.Equal(License.licenseResults.LicenseNotFound, res.License.Result);
                Assert.True(res.ShowPrompt);
                Assert.Equal(RefusingService.LicenseRefused, res.License.StatusMessage);
            });
        }

        [Fact]
        public void Login_RefusedByServer()
        {
            fx.Run(() =>
            {
                var lic = new UserLogin_Client(Dir).Login("user@example.com", "secret");
                Assert.Equal(License.licenseResults.LicenseNotFound, lic.Result);
                Assert.Equal(RefusingService.LoginRefused, lic.StatusMessage);
            });
        }

        [Fact]
        public void GetUserProfile_RefusedByServer_RaisesUserChanged()
        {
            fx.Run(() =>
            {
                var uc = new UserLogin_Client(Dir);
                Licenses user = null;
                var done = new ManualResetEvent(false);
                // The handler is raised from the asynchronous profile fetch; done lets the body
                // wait up to 30 s for it.
                uc.UserChanged += u => { user = u; done.Set(); };
                uc.GetUserProfile_RunAsync("user@example.com", "secret", "54", "");
                Assert.True(done.WaitOne(30000));
                Assert.Equal(Licenses.resultTypes.Error, user.Result);
                Assert.Equal(RefusingService.LoginRefused, user.StatusMessage);
            });
        }

        [Fact]
        public void AcquireWebLicense_RefusedByServer()
        {
            fx.Run(() =>
            {
                // The host refuses the request, and its licence refusal text becomes the status
                // message of the returned licence.
                var lic = new UserLogin_Client(Dir).AcquireWebLicense("54", "1.0", "54-12", "5411 1111", false, false, "12-34");
                Assert.Equal(License.licenseResults.LicenseNotFound, lic.Result);
                Assert.Equal(RefusingService.LicenseRefused, lic.StatusMessage);
            });
        }

        [Fact]
        public void PutBackWebLicense_Forced_RefusedButDeletesLicenseFiles()
        {
            fx.Run(() =>
            {
                var lic = new License { ProductID = "54", LicenseNumber = "5412" };
                Store(lic);
                // With forced = true the call reports failure, yet both local licence files are
                // removed.
                Assert.False(new UserLogin_Client(Dir).PutBackWebLicense(lic, true));
                Assert.False(File.Exists(Path.Combine(Dir, "License.lic")));
                Assert.False(File.Exists(Path.Combine(Dir, "license.xml")));
            });
        }

        [Fact]
        public void GetLatestVersion_NoNewerVersion_IsEmpty()
        {
            // The host reports nothing newer than 1.0, so the result is an empty string rather
            // than null.
            fx.Run(() => Assert.Equal("", new UserLogin_Client(Dir).GetLatestVersion("1.0")));
        }

        [Fact]
        public void LicenseFile_SavedAndRead_WithLicenseXml()
        {
            fx.Run(() =>
            {
                // The ampersand in the email checks that saving and reading escape XML correctly.
                // StartDate is never set here, so it must be filled in by the save or the open.
                Store(new License { ProductID = "54", LicenseNumber = "5412", SeatID = 7, Email = "a&b@example.com", PaymentMethod = License.paymentMethod.OFFLINE, LicenseType = License.licenseTypes.Fixed });
                var lic = new UserLogin_Client(Dir).OpenLicenceFile();
                Assert.Equal("a&b@example.com", lic.Email);
                Assert.Equal(License.licenseTypes.Fixed, lic.LicenseType);
                Assert.False(string.IsNullOrEmpty(lic.StartDate));
                // license.xml holds only the licence number, the seat id and the track flag; \r is
                // stripped so the comparison holds with either line-ending style.
                Assert.Equal("<license>\n<licensenumber>5412</licensenumber>\n<subid>7</subid>\n<track>False</track>\n</license>\n",
                    File.ReadAllText(Path.Combine(Dir, "license.xml")).Replace("\r", ""));
            });
        }

        [Fact]
        public void CheckMigrateFromOlderVersion_CopiesLicenseOfEarlierNumberedVersion()
        {
            fx.Run(() =>
            {
                // The all-users data folder is the test's own folder.
                Environment.SetEnvironmentVariable("ProgramData", Dir);
                // Environment variables are process-wide, not per AppDomain, so the finally
                // removes ProgramData again even when the assertion fails.
                try
                {
                    // The earlier version's licence sits one level deeper, under a product folder,
                    // than the new licence path; its contents are expected to be copied to the new
                    // path.
                    string old = Directory.CreateDirectory(Path.Combine(Dir, "Visual Lighting", "Visual Lighting_v20.02")).FullName;
                    File.WriteAllText(Path.Combine(old, "License.lic"), "old");
                    string lic = Path.Combine(Directory.CreateDirectory(Path.Combine(Dir, "Visual Lighting_v20.3")).FullName, "License.lic");
                    CYRINO.CloudClient211.ApplicationUpgrade.CheckMigrateFromOlderVersion(lic);
                    Assert.Equal("old", File.ReadAllText(lic));
                }
                finally { Environment.SetEnvironmentVariable("ProgramData", null); }
            });
        }
    }
}
