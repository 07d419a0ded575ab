/*
 * Checks a product license in the background and acts on the result through dialogs.
 * HasValidLicense_Async records the request in instance fields and starts a BackgroundWorker.
 * HasValidLicense_DoWork runs the check on its own UserLogin_Client.
 * HasValidLicense_RunWorkerCompleted then uses the shared uc to prompt, log in, save the license,
 * raise LicenseChanged and start the version check. The license it ends with is kept in
 * lastLicense, which EndLicenseSession and the deactivate methods hand to PutBackWebLicense;
 * calling them before any check completes passes null.
 */
using CYRINO.CHelpers;
using CYRINO.ErrorHandler;
using LT_Cloud_Base;
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Xml.Serialization;
using static LT_Cloud_Base.License;
using License = LT_Cloud_Base.License;

namespace LT_Cloud_Client29
{
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [Guid("211EEE43-F11B-4C06-802F-340AC0F1AE28")]
    [ProgId("LT_Cloud_Client29.LicenseManagerCOMClient")]
    [ComSourceInterfaces(typeof(ILicenseManagerCOMClient))]
    [ComVisible(true)]
    public class LicenseManagerCOMClient
    {
        /// <summary>
        /// Set only by ActivateNow and cleared at the end of a completed check. While set, the
        /// login dialog opens whatever the result is, and a LicenseNotFound result is not saved.
        /// </summary>
        private bool forceLogin = false;
        /// <summary>
        /// Static, so it is shared by every instance; each check and each version lookup replaces
        /// it with a new worker.
        /// </summary>
        private static BackgroundWorker mainThread;
        private License lastLicense = null;
        private string _productID;
        private string _productCode;
        private string _Version;
        private bool _IsBeta;
        private bool _showUI;
        private IntPtr _WinHandle;
        public event LicenseChangedHandler LicenseChanged;
        public event NewVersionDetectedHandler NewVersionDetected;
        /// <summary>
        /// Shared client used on the completion side for prompts, saving and returning licenses;
        /// the background check builds its own.
        /// </summary>
        private UserLogin_Client uc = new UserLogin_Client();
        private string commonDataPath = "";

        public LicenseManagerCOMClient()
        {
            this.commonDataPath = "";
        }

        public LicenseManagerCOMClient(string commonDataPath)
        {
            this.commonDataPath = commonDataPath;
        }

        public void ActivateNow(string productID, string Version, IntPtr handle)
        {
            forceLogin = true;
            // Runs a non-beta check with the UI on, using the data path given to the constructor;
            // the forced flag makes the completion handler open the login dialog.
            this.HasValidLicense_Async(productID, Version, false, true, handle, this.commonDataPath);
        }

        public void AcquireWebLicense_RunAsyc(string ProductID, string ProductVersion, string ActivationCode, string SerialNumber)
        {
            // Each call adds another subscription, so after n calls every license change runs
            // uc_LicenseChanged n times.
            uc.LicenseChanged += new UserLogin_Client.LicenseChangedHandler(uc_LicenseChanged);
            uc.AcquireWebLicense_RunAsyc(ProductID, ProductVersion, ActivationCode, SerialNumber, false, false);
        }

        private void uc_LicenseChanged(License License)
        {
            // Without a subscriber to LicenseChanged the acquired license is neither encrypted,
            // saved nor forwarded.
            if (this.LicenseChanged != null)
            {
                BaseEncryption be = new BaseEncryption();
                string XML = be.ToEncryptedString(License.ToXML());
                uc.SaveLicenseFile(License, this.commonDataPath);
                this.LicenseChanged(XML);
            }
        }

        public string HasValidLicense(string ProductID, string Version, bool IsBeta, bool showUI)
        {
            return uc.HasValidLicense(ProductID, Version, IsBeta, showUI).License.Result.ToString();
        }

        public string HasValidLicense_Async(string productID, string Version, bool IsBeta, bool showUI, IntPtr handle, string programDataPath)
        {
            _productID = productID;
            // productID needs at least two characters, or Substring throws after _productID has
            // already been changed.
            _productCode = productID.Substring(0, 2);
            // An empty Version keeps the one from the previous call; only if none is stored is it
            // read from the executable. The worker still receives the caller's Version as passed,
            // even when empty.
            if (!String.IsNullOrEmpty(Version))
            {
                _Version = Version;
            }
            _IsBeta = IsBeta;
            _showUI = showUI;
            _WinHandle = handle;
            commonDataPath = programDataPath;
            if (String.IsNullOrEmpty(_Version))
            {
                _Version = VisualPaths.GetVisualVersion_FromEXE();
            }

            mainThread = new BackgroundWorker();
            mainThread.WorkerReportsProgress = true;
            mainThread.WorkerSupportsCancellation = true;
            mainThread.DoWork += new DoWorkEventHandler(HasValidLicense_DoWork);
            mainThread.RunWorkerCompleted += new RunWorkerCompletedEventHandler(HasValidLicense_RunWorkerCompleted);
            LicenseManagerCOMClient.RequestLicArgs args = new LicenseManagerCOMClient.RequestLicArgs();
            args.ProductID = productID;
            args.Version = Version;
            args.IsBeta = IsBeta;
            args.ShowUI = showUI;
            args.CommonDataPath = commonDataPath;
            args.productCode = _productID;
            uc.CommonDataPath = commonDataPath;
            // Cleared so that EndLicenseSession and the deactivate methods do not act on an old
            // license while the new check runs.
            lastLicense = null;
            mainThread.RunWorkerAsync(args);

            // Returns at once, before the worker finishes, with whatever encrypted license file uc
            // holds at that point; the new result arrives later through LicenseChanged.
            return uc.GetEncryptedLicFile();
        }

        public struct RequestLicArgs
        {
            public string ProductID;
            public string Version;
            public bool IsBeta;
            public bool ShowUI;
            public string CommonDataPath;
            public string productCode;
        }

        /// <summary>
        /// Runs on a pool thread and uses only its argument, not instance state. Any exception
        /// becomes a result with ShowPrompt set and the message in StatusMessage, so the completion
        /// handler shows the error as a prompt instead of failing.
        /// </summary>
        private static void HasValidLicense_DoWork(object sender, DoWorkEventArgs e)
        {
            LicenseManagerCOMClient.RequestLicArgs args = (LicenseManagerCOMClient.RequestLicArgs)e.Argument;
            UserLogin_Client.LicenseResult LicResult = new UserLogin_Client.LicenseResult();
            LicResult.License = new License();
            try
            {
                UserLogin_Client ULC = new UserLogin_Client(args.CommonDataPath);
                LicResult = ULC.HasValidLicense(args.ProductID, args.Version, args.IsBeta, args.ShowUI, args.CommonDataPath);
            }
            catch (Exception ex)
            {
                LicResult.ShowPrompt = true;
                LicResult.License.StatusMessage = "Error occurred while validating license. " + ex.Message;
            }

            e.Result = LicResult;
        }

        /// <summary>
        /// BackgroundWorker raises this on the context that started the worker, so the dialogs open
        /// on the caller's UI thread when started from one. strError records the last stage
        /// reached: a failure in SaveLicenseFile, for example, reports "(106)" in the error dialog.
        /// </summary>
        private void HasValidLicense_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            string EncLicensePath = "";
            string strAction = "";
            string strError = "100";
            uc.CommonDataPath = commonDataPath;
            uc.productCode = _productCode;
            try
            {
                UserLogin_Client.LicenseResult LicResult = (UserLogin_Client.LicenseResult)e.Result;
                strError = "101";
                //if the license is not valid, prompt the user on what they will do (get trail, login, cancel)
                License lic = LicResult.License;
                
                // A valid license that still has a message is shown with an OK button and no login
                // choice. Login follows only if the prompt returns "activate".
                if (LicResult.ShowPrompt && lic.Result == licenseResults.Valid)
                {
                    strError = "102";
                    string strAct = ShowPrompt(lic.StatusMessage, LicResult.CanReTry, false, true, lic.LicenseType);
                    if (strAct == "activate")
                    {
                        lic.StatusMessage = "";
                        LicResult.ShowLogin = true;
                    }
                }
                else
                {
                    if (LicResult.ShowPrompt)
                    {
                        strAction = ShowPrompt(lic.StatusMessage, LicResult.CanReTry, true, false, lic.LicenseType);
                        if (!String.IsNullOrEmpty(strAction))
                        {
                            switch (strAction)
                            {
                                case "retry":
                                    // Retry starts a fresh check with the stored arguments and
                                    // returns, so nothing is saved or raised for this round;
                                    // forceLogin stays set for the next round.
                                    HasValidLicense_Async(_productID, _Version, _IsBeta, _showUI, _WinHandle, this.commonDataPath);
                                    return;
                                case "activate":
                                    LicResult.ShowLogin = true;
                                    break;
                            }
                        }
                    }
                    else
                    {
                        // With no prompt requested, only ProductNotActivated is shown to the user;
                        // any other result goes straight to saving.
                        if (lic.Result == licenseResults.ProductNotActivated)
                        {
                            strAction = ShowPrompt(lic.StatusMessage, LicResult.CanReTry, true, false, lic.LicenseType);
                            if (!String.IsNullOrEmpty(strAction))
                            {
                                switch (strAction)
                                {
                                    case "retry":
                                        HasValidLicense_Async(_productID, _Version, _IsBeta, _showUI, _WinHandle, this.commonDataPath);
                                        return;
                                    case "activate":
                                        LicResult.ShowLogin = true;
                                        break;
                                }
                            }
                        }
                    }
                }

                //show login screen if we are asked to
                if (LicResult.ShowLogin || forceLogin)
                {
                    strError = "103";
                    frmLogIn wLogIn = new frmLogIn();
                    wLogIn.uc = uc;
                    wLogIn.Version = _Version;
                    wLogIn.MyLicense = lic;

                    wLogIn.IntroMessage = lic.StatusMessage;
                    strError = "104";
                    // Modal over the host window whose handle was passed in, wrapped so WinForms
                    // can use it as owner.
                    DialogResult dr = wLogIn.ShowDialog(new WindowWrapper(this._WinHandle));
                    
                    // A cancelled or empty login turns the result into LicenseNotFound and keeps
                    // any existing message, or uses "User Cancelled".
                    if (wLogIn.MyLicense == null || dr != DialogResult.OK)
                    {
                        //none selected, must make trial error and exit, regardless
                        lic.Result = licenseResults.LicenseNotFound;
                        if (String.IsNullOrEmpty(lic.StatusMessage))
                        {
                            lic.StatusMessage = "User Cancelled";
                        }
                    }
                    else
                    {
                        strError = "105";
                        lic = wLogIn.MyLicense;
                    }
                }

                //if we have a valid license, save license file for future offline use
                bool goodResult = true;
                // During a forced activation a LicenseNotFound result, including a cancelled
                // login, skips saving, so the license file on disk is left as it was.
                if (forceLogin && lic.Result == licenseResults.LicenseNotFound)
                {
                    //don't erase license file if we are forcing a login and the account has no license
                    goodResult = false;
                }

                if(goodResult)
                {
                    if (_IsBeta)
                    {
                        lic.LicenseType = licenseTypes.Beta;
                    }
                    strError = "106";
                    uc.SaveLicenseFile(lic, this.commonDataPath);
                    strError = "107";
                    EncLicensePath = lic.ToXML();
                    strError = "108";
                    // The encrypted XML is what LicenseChanged subscribers receive.
                    EncLicensePath = uc.LicenseToEncXML(lic);
                    strError = "109";
                    if (this.LicenseChanged != null)
                    {
                        this.LicenseChanged(EncLicensePath);
                    }
                    VisualInstances visualInstance = new VisualInstances();
                    // History upload and version check run only when at most one instance is
                    // counted, the license is valid and not Fixed. Failures in either are ignored.
                    // GetInstanceCount returns 1 when it cannot enumerate processes, so that case
                    // still qualifies.
                    if (visualInstance.GetInstanceCount()<= 1 && lic.Result == licenseResults.Valid && lic.LicenseType != licenseTypes.Fixed)
                    {
                        try
                        {
                            uc.UploadHistory(lic.SeatID);

                        }
                        catch (Exception)
                        {
                        }
                        try
                        {
                            this.GetLatestVersion();
                        }
                        catch (Exception)
                        {
                        }

                    }
                }
                forceLogin = false;
                //store last license
                lastLicense = lic;
            }
            catch (Exception ex)
            {
                this.ShowErrorPrompt(ex, "Error verifying license.("+ strError+ ")");
            }
        }

        private void GetLatestVersion()
        {
            try
            {
                // Replaces the shared worker field; the license worker has already completed by
                // this point.
                mainThread = new BackgroundWorker();
                mainThread.WorkerReportsProgress = true;
                mainThread.WorkerSupportsCancellation = true;
                mainThread.DoWork += new DoWorkEventHandler(LatestVersion_DoWork);
                mainThread.RunWorkerCompleted += new RunWorkerCompletedEventHandler(LatestVersion_RunWorkerCompleted);
                if (String.IsNullOrEmpty(_Version))
                {
                    _Version = VisualPaths.GetVisualVersion_FromEXE();
                }
                mainThread.RunWorkerAsync(_Version);
            }
            catch (Exception)
            {
            }
        }

        private static void LatestVersion_DoWork(object sender, DoWorkEventArgs e)
        {
            string source = e.Argument.ToString();
            UserLogin_Client uc = new UserLogin_Client();
            e.Result = uc.GetLatestVersion(source); 
        }

        private void LatestVersion_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            try
            {
                // A null result throws here and is ignored by the catch; an empty string raises no
                // event.
                if (!String.IsNullOrEmpty(e.Result.ToString()) && this.NewVersionDetected != null)
                {
                    this.NewVersionDetected(e.Result.ToString());
                }
            }
            catch (Exception)
            { }

        }

        public void EndLicenseSession()
        {
            VisualInstances visualInstance = new VisualInstances();

            //if we are the last Visual running, and we had a license, try and put it back
            if (lastLicense != null && lastLicense.LicenseType != licenseTypes.Fixed
                && visualInstance.GetInstanceCount()<= 1)
            {

                //before ending, we can put the license back, to make it available for others to use... this is optional
                uc.PutBackWebLicense(lastLicense, false);
            }
        }

        public bool DeActivateFixedLicense(IntPtr handle)
        {
            // Stored so that later prompts use this window as their owner.
            this._WinHandle = handle;
            return uc.PutBackWebLicense(lastLicense, true);
        }

        public bool DeactivateLicense(string commonDataPath)
        {
            uc.CommonDataPath = commonDataPath;
            return uc.PutBackWebLicense(lastLicense, true);
        }

        private void ShowErrorPrompt(Exception ex, string msg)
        {
            ErrorReport ep = new ErrorReport(ex);
            ep.TopMost = true;
            ep.ErrorTitle = "Visual License";
            ep.FriendlyMessage = msg;
            ep.ShowEndProgramButton = false;
            ep.ShowDialog();
            ep.Dispose();
        }

        /// <summary>
        /// Returns the form's resultString, which is read before Dispose; the callers act on
        /// "retry" and "activate". Trial licenses get the trial caption, and canContinue relabels
        /// the cancel button to OK.
        /// </summary>
        private string ShowPrompt(string msg, bool canRetry, bool canLogin, bool canContinue, licenseTypes LicType)
        {
            frmPrompt wp = new frmPrompt();
            wp.TopMost = true;
            wp.ShowTryAgain = canRetry;
            wp.ShowLogin = canLogin;
            wp.Message = msg;
            wp.Text = GetFormCaption();
            if(LicType == licenseTypes.Trial)
            {
                wp.Text = GetFormCaption_Trial();
            }
            if (canContinue)
            {
                wp.CancelText = "&OK";
            }
            wp.ShowDialog(new WindowWrapper(this._WinHandle));
            string setOption = wp.resultString;
            wp.Dispose();
            return setOption;
        }

        private string GetFormCaption()
        {
            return string.Format("Visual Activation ({0})", _Version);
        }

        private string GetFormCaption_Trial()
        {
            return string.Format("Trial License ({0})", _Version);
        }

    }
}
