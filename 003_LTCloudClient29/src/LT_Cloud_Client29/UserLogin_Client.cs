/*
 * Handles client-side licensing: it decides whether this machine holds a usable license, talks to
 * a license web service and keeps the license as an encrypted file on disk. Every server call goes
 * through GetResponseFromVisualServer, which sends a command name with an encrypted parameter
 * string; most callers then decrypt the reply and parse its XML into a License or Licenses object.
 * HasValidLicense is the main entry. It reads the license file, picks a validator by beta flag,
 * product prefix or license type, turns the outcome into UI flags in a LicenseResult, and saves
 * the file again. CommonDataPath and currentLicense are shared state: CommonDataPath decides where
 * LicenseFile points, and DeactivateLicense and GetEncryptedLicFile work on whatever license the
 * last check left in currentLicense. Two operations run on a shared static BackgroundWorker and
 * report back through the UserChanged and LicenseChanged events.
 */
using System;
using System.IO;
using CYRINO.CloudClient211;
using LT_Cloud_Base;

namespace LT_Cloud_Client29;

/// <summary>
/// Exposed to COM with a dual class interface; ComSourceInterfaces lets COM clients sink the
/// UserChanged and LicenseChanged events through the IUserLogin event interface.
/// </summary>
[System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
[System.Runtime.InteropServices.Guid("21139281-661B-4340-8CBA-6C6A45B78568")]
[System.Runtime.InteropServices.ComSourceInterfaces(typeof(IUserLogin))]
[System.Runtime.InteropServices.ComVisible(true)]
[System.Runtime.InteropServices.ProgId("LT_Cloud_Client29.UserLogin_Client")]
public class UserLogin_Client
{
    private const string connError2 = "Cannot connect to the license server.";
    /// <summary>
    /// One generator per instance, shared by every CreateSerialNumber call on this object.
    /// </summary>
    private Random rand = new Random();

    public delegate void UserChangedHandler(Licenses User);

    public delegate void LicenseChangedHandler(License License);

    /// <summary>
    /// Outcome of HasValidLicense: the license and its XML, plus flags telling the caller whether
    /// to show the login form, a message prompt, and whether a retry is offered.
    /// </summary>
    public struct LicenseResult
    {
        public License License;
        public string LicenseXML;
        public bool ShowLogin;
        public bool ShowPrompt;
        public bool CanReTry;
    }

    public struct RequestLicArgs
    {
        public string ProductID;
        public string Version;
        public bool IsBeta;
        public bool ShowUI;
    }

    /// <summary>
    /// Static, so every instance shares one worker; each RunAsync call replaces it with a fresh
    /// worker whose completion handler is bound to the instance that started it.
    /// </summary>
    private static System.ComponentModel.BackgroundWorker thread;
    #region "Public Vars"
    public bool isFirstTimeUse;
    /// <summary>
    /// Used only while CommonDataPath is empty; it is built by plain concatenation, so the folder
    /// string must already end with a separator.
    /// </summary>
    public string _LicenseFile = CYRINO.CHelpers.VisualPaths.GetCommonDataPath() + "License.lic";

    public string LicenseFile {
        // CommonDataPath wins when set, e.g. "C:\Data" gives "C:\Data\License.lic", and any value
        // stored through the setter is ignored until CommonDataPath is empty again.
        get => string.IsNullOrEmpty(CommonDataPath) ? _LicenseFile : Path.Combine(CommonDataPath, "License.lic");
        set => _LicenseFile = value;
    }

    private string _LicenseFileXML = CYRINO.CHelpers.VisualPaths.GetCommonDataPath() + "License.xml";

    /// <summary>
    /// Set by the constructor, the five-argument HasValidLicense, SaveLicenseFile and
    /// DeactivateLicense; each change moves LicenseFile for every later read and write.
    /// </summary>
    public string CommonDataPath = "";
    public string productCode = "";

    /// <summary>
    /// Working license shared across calls: HasValidLicense rebuilds it, GetEncryptedLicFile falls
    /// back to it and DeactivateLicense sends it back to the server.
    /// </summary>
    private License currentLicense = new License();

    public string LastMessagePrompt = "";
    #endregion
    #region "Delegates"
    public event UserChangedHandler? UserChanged;
    public event LicenseChangedHandler? LicenseChanged;
    #endregion

    #region "Constructors"
    public UserLogin_Client()
    {
    }

    public UserLogin_Client(string commonDataPath)
    {
        CommonDataPath = commonDataPath;
    }

    #endregion

    #region "General Functions"

    /// <summary>
    /// Serializes the license and encrypts the XML with BaseEncryption, the same class used for the
    /// file and the server packets.
    /// </summary>
    public string LicenseToEncXML(License lic)
    {
        var enc = new BaseEncryption();
        var xml = lic.ToXML();
        return enc.ToEncryptedString(xml);
    }

    public string LicenseToXML(License lic)
    {
        var xml = lic.ToXML();
        return xml;
    }

    /// <summary>
    /// Returns the license as an encrypted string. An existing file is decrypted with
    /// FromEncryptedFile and re-encrypted with ToEncryptedString, so the result has the same form
    /// as the string packets. With no file, currentLicense is encrypted instead, which is an empty
    /// License unless a check has already run.
    /// </summary>
    public string GetEncryptedLicFile()
    {
        string lFile = "";

        //migrate from old version of visual
        if (!File.Exists(LicenseFile))
            ApplicationUpgrade.CheckMigrateFromOlderVersion(LicenseFile);

        var enc = new BaseEncryption();
        if (File.Exists(LicenseFile))
        {
            lFile = enc.FromEncryptedFile(LicenseFile);
            lFile = enc.ToEncryptedString(lFile);
        }
        else
        {
            lFile = enc.ToEncryptedString(currentLicense.ToXML());
        }

        return lFile;
    }

    /// <summary>
    /// Sends the credentials as one encrypted "name | pw" string under the "login" command and
    /// parses the decrypted reply into a License. Server and parse failures do not throw: either
    /// one yields Result Error with a prefixed message.
    /// </summary>
    public License Login(string name, string pw)
    {
        var bEnc = new BaseEncryption();
        var nameAndPW = name + " | " + pw;
        string packet;
        packet = bEnc.ToEncryptedString(nameAndPW);

        string response = "";
        var lic = new License();
        
        try
        {
            response = GetResponseFromVisualServer("login", packet);
            
            try
            {
                response = bEnc.FromEncryptedString(response);
                lic.FromXML(response);
            }
            catch (Exception ex)
            {
                lic.Result = License.licenseResults.Error;
                lic.StatusMessage = FormatConnectErrorMessage("Server response: " + ex.Message);
            }
        }
        catch (Exception ex)
        {
            lic.Result = License.licenseResults.Error;
            lic.StatusMessage = FormatConnectErrorMessage(ex.Message);
        }

        // Any result other than Active is logged with the reply. After a transport failure the
        // reply is still empty; after a failed decryption it holds the encrypted text, and after a
        // failed parse it holds the decrypted text.
        if (lic.Result != License.licenseResults.Active)
        {
            var logger = new CYRINO.CHelpers.Logging(CYRINO.CHelpers.Logging.Scope.Domain);
            logger.LogError(lic.StatusMessage);
            logger.LogError(response);
        }

        return lic;
    }

    #endregion


    /// <summary>
    /// Sets CommonDataPath first; the value stays on the instance and moves LicenseFile for every
    /// later call.
    /// </summary>
    public LicenseResult HasValidLicense(string ProductID, string Version, bool IsBeta, bool showUI, string CommonDataPath)
    {
        this.CommonDataPath = CommonDataPath;
        return HasValidLicense(ProductID, Version, IsBeta, showUI);
    }

    /// <summary>
    /// Decides whether the product may run. The local lic carries the verdict, starting as Active,
    /// while currentLicense carries the data read from or created for the file; the verdict is
    /// copied into currentLicense at the end and the file is rewritten. Example: a non-beta ID not
    /// starting with "94", a file typed Fixed, a validator returning Expired with message "M", and
    /// showUI true. Unless the validator left currentLicense.Result at GracePeriod or Unlicenced,
    /// this ends with ShowPrompt true, CanReTry false, ShowLogin false, the message "Visual
    /// licensing issue: M", and the file saved as Expired.
    /// </summary>
    public LicenseResult HasValidLicense(string ProductID, string Version, bool IsBeta, bool showUI)
    {
        // ProductID needs at least two characters, or Substring throws; this two-character prefix
        // is what the cloud validator receives as productCode.
        productCode = ProductID.Substring(0, 2);
        var res = new LicenseResult();
        res.ShowLogin = false;
        res.ShowPrompt = false;
        res.CanReTry = true;
        string msg = "Please login to acquire a License.";
        // Reset on each call so nothing from an earlier check carries over; an existing file
        // replaces it below.
        currentLicense = new License();
        currentLicense.ProductID = ProductID;

        //----------------------------------
        // Create helper class
        //----------------------------------
        var lHelp = new clsLicense_Helper();

        //----------------------------------
        // Define an empty License object.
        //----------------------------------
        var lic = new License();
        lic.Result = License.licenseResults.Active;    // Set default status to valid
                                                       // We will set this value depending on license
        lic.ProductID = ProductID;
        // The display name is the lower-cased ID with every "beta" removed, e.g. "54Beta" becomes
        // "54".
        lic.ProductName = ProductID.ToLower().Replace("beta", "");
        lic.ProductVersion = Version;

        //migrate from old version of visual
        if (!File.Exists(LicenseFile) && ProductID.StartsWith("54"))
            ApplicationUpgrade.CheckMigrateFromOlderVersion(LicenseFile);

        //----------------------------------
        // Check if the license.lic file exists
        // If it doesn't exist, this is "First Time use"
        // so we need to create a serial number
        // and we also need to clear out old license info
        //----------------------------------
        if (!File.Exists(LicenseFile))
        {
            // This method only ever sets the field to true, so once a check runs without a file,
            // this instance treats every later check as first use.
            isFirstTimeUse = true;
            if (IsBeta)
            {
                var lBeta = new clsLicense_Beta(this);
                lic.Result = lBeta.Validate(ref lic);
                msg = lBeta.UserMessage;
            }
            else
            {
                msg = "";
                // A non-beta first run fills in the identity fields and forces ConnectionError
                // with an empty message; both branches below that can follow then end with
                // ShowLogin true.
                currentLicense.SerialNumber = CreateSerialNumber(currentLicense.ProductID);
                currentLicense.DeviceName = clsLicense_Helper.GetMachineName();
                currentLicense.DeviceMAC = clsLicense_Helper.GetMACAddress();
                lic.Result = License.licenseResults.ConnectionError;
            }
        }
        else
        {
            // This is not first run, so open the license file.
            // Once we have the license file, we need to check the Result.
            // SHOULD NEVER BE Acquired or Unlicenced here this indicates a problem and the version on file
            // needs to be deleted.

            currentLicense = OpenLicenceFile();
            // The version passed in overrides the one stored in the file, so validators see the
            // running version.
            currentLicense.ProductVersion = Version;
            
            if (string.IsNullOrEmpty(currentLicense.DeviceName))
            {
                currentLicense.DeviceName = clsLicense_Helper.GetMachineName();
            }

            
            // With more than one running instance the method returns early. The license is neither
            // validated nor saved, the flags keep their defaults (no login, no prompt, retry
            // allowed), and Result is whatever the file held.
            var instanceCounter = new VisualInstances();
            if (instanceCounter.GetInstanceCount() > 1)
            {
                //if the instance counter is greater than one the user must manually kill the other instances
                res.License = currentLicense;
                res.LicenseXML = currentLicense.ToXML();
                return res;
            }
            else
            {
                // Same object as currentLicense here; the switch reads its LicenseType before any
                // validator can replace currentLicense through ref.
                var lic2 = currentLicense;
                //----------------------------------
                // Based upon what type of license we have defined
                // determine what type of license verification routine
                // to use.
                //----------------------------------
                if (IsBeta)
                {
                    var lBeta = new clsLicense_Beta(this);
                    lic.Result = lBeta.Validate(ref currentLicense);
                    msg = lBeta.UserMessage;
                }
                else if (ProductID.ToString().StartsWith("94"))
                {
                    // IDs starting with "94" use this validator whatever type the file holds; the
                    // beta flag is tested first, so a beta build never gets here.
                    var _lControl = new clsLicense_Controls(this);
                    lic.Result = _lControl.Validate(ref currentLicense);
                    msg = _lControl.UserMessage;
                }
                else
                {
                    // Dispatch on the type stored in the file; Cloud and Pro share the cloud
                    // validator, which also takes the two-character productCode.
                    switch (lic2.LicenseType)
                    {
                        case License.licenseTypes.Beta:
                            var lBeta = new clsLicense_Beta(this);
                            lic.Result = lBeta.Validate(ref currentLicense);
                            msg = lBeta.UserMessage;
                            break;

                        case License.licenseTypes.Fixed:
                            var lFixed = new clsLicense_Fixed(this);
                            lic.Result = lFixed.Validate(ref currentLicense);
                            msg = lFixed.UserMessage;
                            break;

                        case License.licenseTypes.Cloud:
                            var lCloud = new clsLicense_Cloud(this);
                            lic.Result = lCloud.Validate(ref currentLicense, productCode);
                            msg = lCloud.UserMessage;
                            break;
                        case License.licenseTypes.Pro:
                            var _lCloud = new clsLicense_Cloud(this);
                            lic.Result = _lCloud.Validate(ref currentLicense, productCode);
                            msg = _lCloud.UserMessage;
                            break;
                        case License.licenseTypes.Trial:
                            var _lControl = new clsLicense_Trial(this);
                            lic.Result = _lControl.Validate(ref currentLicense);
                            msg = _lControl.UserMessage;
                            break;

                        // An unknown or unset type is treated like a missing activation:
                        // ConnectionError leads to the login form below.
                        default:
                            lic.Result = License.licenseResults.ConnectionError;
                            msg = "Login to activate web license";
                            break;
                    }
                }
            }
        }
        // A validator message overrides the stored status. With no message, the stored status
        // becomes msg, so a status saved by an earlier run can drive the prompts below.
        if (!string.IsNullOrEmpty(msg))
        {
            currentLicense.StatusMessage = msg;

        }
        else
        {
            msg = currentLicense.StatusMessage;
        }

        // A first non-beta run with no message goes straight to the login form without a prompt.
        if (isFirstTimeUse && string.IsNullOrEmpty(msg) && !IsBeta)
        {
            //show the login and define a license credentials. 
            res.ShowLogin = true; ;
            res.ShowPrompt = false;
            currentLicense.StatusMessage = "Visual needs to activate to verify the current license.";
        }
        else
        {
            // Expired changes the flags only when showUI is true; otherwise no prompt is raised
            // and the expired result is still saved.
            if (lic.Result == License.licenseResults.Expired)
            {
                if (showUI)
                {
                    // res is the fresh struct made at the start, so License is null here and
                    // currentLicense is attached before its message is prefixed.
                    if (res.License == null)
                        res.License = currentLicense;

                    res.License.StatusMessage = "Visual licensing issue: " + msg;
                    
                    res.ShowPrompt = true;
                    res.CanReTry = false;
                }
            }
            else if (lic.Result != License.licenseResults.Active)
            {
                if (msg == "")
                {
                    msg = "Visual needs to activate to verify the current license.";
                }

                // A missing serial is generated, so the license saved below always carries one.
                if (string.IsNullOrEmpty(currentLicense.SerialNumber))
                {
                    currentLicense.SerialNumber = CreateSerialNumber(currentLicense.ProductID);
                }
                currentLicense.Email = currentLicense.Email;
                currentLicense.StatusMessage = msg;
                res.ShowPrompt = true;

                //retry is only for bad internet connection
                //this error can be gotten when attempt to do insecure data transfer
                if (lic.Result == License.licenseResults.ConnectionError)
                {
                    // ConnectionError switches from the prompt to the login form with no retry;
                    // the beta and first-use branches below can still change these flags.
                    res.CanReTry = false;
                    res.ShowLogin = true;
                    res.ShowPrompt = false;
                }


                // Beta sets ShowPrompt again, so after a connection error a beta build has both
                // ShowLogin and ShowPrompt set.
                if (IsBeta)
                {
                    res.ShowPrompt = true;
                    currentLicense.StatusMessage = "The beta release of Visual must verify the current license. " + msg;
                }
                else if (isFirstTimeUse)
                {
                    res.ShowLogin = true;
                    currentLicense.StatusMessage = "Visual needs to activate to verify the current license.";
                }
            }
            else if (currentLicense.Result == License.licenseResults.Active && !string.IsNullOrEmpty(msg) && !msg.Contains("Grace period"))
            {
                // An active license with a validator message that does not mention "Grace period"
                // is still shown as a prompt without retry; this test reads currentLicense.Result,
                // not lic.Result.
                currentLicense.StatusMessage = msg;
                res.ShowPrompt = true;
                res.CanReTry = false;
            }
        }

        // Grace period and unlicensed states both end as GracePeriod with a prompt and retry
        // enabled, overriding the verdict and any CanReTry false set above; e.g. an Expired
        // verdict with currentLicense.Result at GracePeriod is saved as GracePeriod.
        if (currentLicense.Result == License.licenseResults.GracePeriod || currentLicense.Result == License.licenseResults.Unlicenced)
        {
            res.ShowPrompt = true;
            lic.Result = License.licenseResults.GracePeriod;
            res.CanReTry = true;
        }

        // The verdict enters the saved license only now, after every message and flag decision.
        currentLicense.Result = lic.Result;
        res.License = currentLicense;
        res.LicenseXML = currentLicense.ToXML();
        // Every path that reaches here rewrites the file, which also refreshes DeviceName,
        // DeviceMAC and an empty StartDate; a write failure throws out of this method.
        SaveLicenseFile(currentLicense, CommonDataPath);
        return res;
    }

    /// <summary>
    /// Starts the "getuser" request on the static worker. The argument is one pipe-separated string
    /// with no spaces, e.g. "user|secret|False|54|HOST"; the floating flag is always false and
    /// prints as "False". The result arrives through UserChanged.
    /// </summary>
    public void GetUserProfile_RunAsync(string UserName, string Password, string ProductID, string DeviceName)
    {
        thread = new System.ComponentModel.BackgroundWorker();
        thread.WorkerReportsProgress = true;
        thread.WorkerSupportsCancellation = true;
        thread.DoWork += GetUserProfile_DoWork;
        thread.RunWorkerCompleted += GetUserProfile_RunWorkerCompleted;
        bool hasFloatingLicense = false;
        if (string.IsNullOrEmpty(DeviceName))
            DeviceName = clsLicense_Helper.GetMachineName();
        thread.RunWorkerAsync(UserName + "|" + Password + "|" + hasFloatingLicense + "|" + ProductID + "|" + DeviceName);
    }

    /// <summary>
    /// Static, so it reaches no instance state on the worker thread and hands its Licenses back
    /// only through e.Result. Errors become Result Error with a prefixed message, and any result
    /// other than Available is logged with the reply.
    /// </summary>
    private static void GetUserProfile_DoWork(object sender, System.ComponentModel.DoWorkEventArgs e)
    {
        var bEnc = new BaseEncryption();
        var packet = bEnc.ToEncryptedString(e.Argument.ToString());

        string response = "";
        var lics = new Licenses();
        try
        {
            response = GetResponseFromVisualServer("getuser", packet);
            
            try
            {
                response = bEnc.FromEncryptedString(response);
                lics.FromXML(response);
            }
            catch (Exception ex)
            {
                lics.Result = Licenses.resultTypes.Error;
                lics.StatusMessage = FormatConnectErrorMessage("Server response: " + ex.Message);
            }
        }
        catch (Exception ex)
        {
            lics.Result = Licenses.resultTypes.Error;
            lics.StatusMessage = FormatConnectErrorMessage(ex.Message);
        }

        if (lics.Result != Licenses.resultTypes.Available)
        {
            var logger = new CYRINO.CHelpers.Logging(CYRINO.CHelpers.Logging.Scope.Domain);
            logger.LogError(lics.StatusMessage);
            logger.LogError(response);
        }

        e.Result = lics;
        bEnc = null;
    }

    /// <summary>
    /// Runs when the worker finishes, on the synchronization context that started it when there is
    /// one (such as a UI thread), and passes the Licenses to UserChanged.
    /// </summary>
    private void GetUserProfile_RunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
    {
        UserChanged(e.Result as Licenses);
    }

    /// <summary>
    /// Synchronous activation. Codes lose outer whitespace, spaces and dashes, e.g. " AB-12 34 "
    /// becomes "AB1234"; the fields are then joined with " | " and sent under "getlicense". Error
    /// handling and logging follow Login.
    /// </summary>
    public License AcquireWebLicense(string ProductID, string ProductVersion, string LicenseNumber, string SerialNumber,
                                    bool ForceOtherUserOff, bool PromptWinFormsLogin, string ActCode)
    {
        var bEnc = new BaseEncryption();

        ActCode = ActCode.Trim().Replace(" ", "").Replace("-", "");
        SerialNumber = SerialNumber.Trim().Replace(" ", "").Replace("-", "");
        LicenseNumber = LicenseNumber.Trim().Replace(" ", "").Replace("-", "");

        var Params = ActCode + " | " + SerialNumber + " | " + ProductID + " | " + ProductVersion + " | " + clsLicense_Helper.GetMachineName() + " | " +
            clsLicense_Helper.GetUserName() + " | " + clsLicense_Helper.GetIPAddress() + " | " + ActCode;
        
        string packet;
        packet = bEnc.ToEncryptedString(Params);

        string response = "";
        var lic = new License();
        
        try
        {
            response = GetResponseFromVisualServer("getlicense", packet);
            
            try
            {
                response = bEnc.FromEncryptedString(response);
                lic.FromXML(response);
            }
            catch (Exception ex)
            {
                lic.Result = License.licenseResults.Error;
                lic.StatusMessage = FormatConnectErrorMessage("Server response: " + ex.Message);
            }
        }
        catch (Exception ex)
        {
            lic.Result = License.licenseResults.Error;
            lic.StatusMessage = FormatConnectErrorMessage(ex.Message);
        }

        if (lic.Result != License.licenseResults.Active)
        {
            var logger = new CYRINO.CHelpers.Logging(CYRINO.CHelpers.Logging.Scope.Domain);
            logger.LogError(lic.StatusMessage);
            logger.LogError(response);
        }

        return lic;
    }

    /// <summary>
    /// Asynchronous activation: the same code clean-up, seven " | "-separated fields starting with
    /// the activation code, and the worker's License delivered through LicenseChanged.
    /// </summary>
    public void AcquireWebLicense_RunAsyc(string ProductID,
                                          string ProductVersion, string ActivationCode, string SerialNumber,
                                          bool ForceOtherUserOff, bool PromptWinFormsLogin)
    {
        ActivationCode = ActivationCode.Trim().Replace(" ", "").Replace("-", "");
        SerialNumber = SerialNumber.Trim().Replace(" ", "").Replace("-", "");

        var Params = ActivationCode + " | " + SerialNumber + " | " + ProductID + " | " + ProductVersion + " | " + clsLicense_Helper.GetMachineName() + " | " +
            clsLicense_Helper.GetUserName() + " | " + clsLicense_Helper.GetIPAddress();
        // Replaces the shared static worker; a previous worker still running keeps its own
        // handlers and still completes.
        thread = new System.ComponentModel.BackgroundWorker();
        thread.WorkerReportsProgress = true;
        thread.WorkerSupportsCancellation = true;

        thread.DoWork += AcquireWebLicence_DoWork;
        thread.RunWorkerCompleted += AcquireWebLicence_RunWorkerCompleted;
        thread.RunWorkerAsync(Params);
    }

    /// <summary>
    /// Same request and parsing as AcquireWebLicense, run on the worker thread, with extra
    /// diagnostics when the server call fails.
    /// </summary>
    private static void AcquireWebLicence_DoWork(object sender, System.ComponentModel.DoWorkEventArgs e)
    {
        var bEnc = new BaseEncryption();
        var packet = bEnc.ToEncryptedString(e.Argument.ToString());

        string response = "";
        var lic = new License();
        var logger = new CYRINO.CHelpers.Logging(CYRINO.CHelpers.Logging.Scope.Domain);
        try
        {
            response = GetResponseFromVisualServer("getlicense", packet);
            
            try
            {
                response = bEnc.FromEncryptedString(response);
                lic.FromXML(response);
            }
            catch (Exception ex)
            {
                lic.Result = License.licenseResults.Error;
                lic.StatusMessage = FormatConnectErrorMessage("Server response: " + ex.Message);
            }
        }
        catch (Exception ex)
        {
            lic.Result = License.licenseResults.Error;
            lic.StatusMessage = FormatConnectErrorMessage(ex.Message);
            logger.LogError(lic.StatusMessage);
            var param = e.Argument.ToString();
            var separator = param.IndexOf(" | ");
            // Logs only the text from the first " | " onward, so the leading activation code stays
            // out of the log; with no separator, nothing follows the marker.
            logger.LogError("Param: ***" + (separator >= 0 ? param.Substring(separator) : ""));
            // The packet length shows whether encryption produced anything before the call failed.
            if (string.IsNullOrEmpty(packet))
            {
                logger.LogError("enc failed, returned null string");
            }
            else
            {
                logger.LogError("Param enc length: " + packet.Length);
            }
        }
        
        if (lic.Result != License.licenseResults.Active)
        {
            logger.LogError(lic.StatusMessage);
            logger.LogError(response);
        }

        e.Result = lic;
        bEnc = null;
        logger = null;
    }

    /// <summary>
    /// Prefixes every connection or parse failure, e.g. "timeout" becomes "Could not connect to the
    /// license server. timeout".
    /// </summary>
    private static string FormatConnectErrorMessage(string errorMessage)
    {
        errorMessage = "Could not connect to the license server. " + errorMessage;
        return errorMessage;
    }

    /// <summary>
    /// Passes the worker's License to LicenseChanged.
    /// </summary>
    private void AcquireWebLicence_RunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
    {
        LicenseChanged(e.Result as License);
    }

    /// <summary>
    /// Sets the data path, then returns currentLicense to the server with forced deactivation,
    /// which also deletes the local license files. currentLicense is whatever the last
    /// HasValidLicense call left, or an empty License.
    /// </summary>
    public bool DeactivateLicense(string commonDataPath)
    {
        CommonDataPath = commonDataPath;
        return PutBackWebLicense(currentLicense, true);
    }

    /// <summary>
    /// Sends "licenseNumber | deviceName | True/False | cpuInfo" under "putlicense" and returns
    /// true only when the reply, trimmed and lower-cased, is "true". A failed call leaves the reply
    /// empty and gives false; a null license returns false with no server call.
    /// </summary>
    public bool PutBackWebLicense(License lic, bool forceDeactivate)
    {
        if (lic == null)
        {
            return false;
        }

        var bEnc = new BaseEncryption();
        var hwinfo = "";
        try
        {
            // Reads the processor vendor and name from the registry as "vendor/name". If the key
            // is missing, OpenSubKey returns null and the resulting exception is swallowed,
            // leaving the field empty.
            string hwregDesc = "HARDWARE\\DESCRIPTION\\System\\CentralProcessor\\0\\";
            var hwreg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(hwregDesc, false);
            hwinfo = hwreg.GetValue("VendorIdentifier", "") + "/" + hwreg.GetValue("ProcessorNameString", "");
        }
        catch (Exception)
        {
        }

        string Params;
        Params = lic.LicenseNumber + " | " + lic.DeviceName + " | " + forceDeactivate.ToString() + " | " + hwinfo;
        string packet;
        packet = bEnc.ToEncryptedString(Params);

        var res = false;
        string response = "";
        
        try
        {
            response = GetResponseFromVisualServer("putlicense", packet);
        }
        catch (Exception ex)
        {
            var logger = new CYRINO.CHelpers.Logging(CYRINO.CHelpers.Logging.Scope.Domain);
            logger.LogError("Cannot put lic back from server, " + ex.Message);
            logger.LogError(response);
        }
        
        res = response.ToLower().Trim() == "true";

        // With forceDeactivate, the license file and license.xml in the same folder are deleted
        // even when the server did not confirm; delete errors are ignored.
        if (forceDeactivate)
        {
            try
            {
                File.Delete(LicenseFile);
                File.Delete(Path.Combine(Path.GetDirectoryName(LicenseFile), "license.xml"));
            }
            catch (Exception)
            {
            }
        }

        return res;
    }

    /// <summary>
    /// Sends the encrypted version string under "latestversion" and returns the reply as received,
    /// without decrypting it, or an empty string when the call fails.
    /// </summary>
    public string GetLatestVersion(string version)
    {
        var enc = new BaseEncryption();
        var sParams = version;

        string packet;
        packet = enc.ToEncryptedString(sParams);

        string response = "";
        
        try
        {
            response = GetResponseFromVisualServer("latestversion", packet);
        }
        catch (Exception)
        {
        }
        
        return response;
    }

    /// <summary>
    /// Single transport for every command: the command name goes in clear and the parameters arrive
    /// already encrypted. Any failure is rethrown as a plain Exception carrying only the original
    /// message, which is all the callers read.
    /// </summary>
    private static string GetResponseFromVisualServer(string cmd, string encParams)
    {
        string response = "";
        try
        {
            var visualWebservice = new CYRINO.CloudClient211.com.visual_3d.www.Service();

            // 1.5.9.8 Enforce TLS
            System.Net.ServicePointManager.Expect100Continue = true;
            // Sets TLS 1.2 on the process-wide ServicePointManager, so it also applies to other
            // HTTP connections the process opens afterwards.
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12;

            visualWebservice.Url = CYRINO.CloudClient.ServiceEndpoints.GetServiceURL();

            // Timeout is in milliseconds, so a call gives up after 15 seconds.
            visualWebservice.Timeout = 15000;
            response = visualWebservice.GetEncContent(cmd, encParams);
        }
        catch (Exception ex)
        {
            throw new Exception(ex.Message);
        }

        return response;
    }

    /// <summary>
    /// Also sets CommonDataPath, so the file goes to that folder, or to the default path when the
    /// value is empty. An empty StartDate becomes the current local time, and the device name and
    /// MAC are replaced with this machine's values, so the saved file always names the machine that
    /// wrote it. It returns true or throws, never false.
    /// </summary>
    public bool SaveLicenseFile(License lic, string CommonDataPath)
    {
        this.CommonDataPath = CommonDataPath;
        if (string.IsNullOrEmpty(lic.StartDate))
            lic.StartDate = DateTime.Now.ToString();
        lic.DeviceName = Environment.MachineName;
        lic.DeviceMAC = clsLicense_Helper.GetMACAddress();

        var xml = lic.ToXML();
        var enc = new BaseEncryption();
        xml = enc.ToEncryptedString(xml);
        xml = enc.FromEncryptedString(xml);
        try
        {
            enc.ToEncryptedFile(xml, LicenseFile);
        }
        catch (Exception)
        {
            // A write failure is replaced by a message naming the target path; the original
            // exception is dropped.
            throw new Exception("Cannot save license file to '" + LicenseFile + "'. Visual requires permission to the windows program data folder.");
        }

        // The recent-file record receives the folder of the license file, not its full path.
        var recent = new clsRecent();
        //Drop the last \ of file path
        recent.UpdateRecentFile(lic.PaymentMethod, lic.LicenseType, Path.GetDirectoryName(LicenseFile), lic.LicenseNumber, lic.SeatID);

        return true;
    }

    /// <summary>
    /// Starts the history upload asynchronously for the given license detail ID, passing the folder
    /// of the license file.
    /// </summary>
    public void UploadHistory(int LicDetID)
    {
        var hist = new UserHistory();
        hist.UploadHistory_RunAsync(Path.GetDirectoryName(LicenseFile), LicDetID);
    }

    /// <summary>
    /// Reads the license back. A missing file gives an empty License with Result Unlicenced, and a
    /// read failure throws with a permission message. The decrypted text is sanitized before
    /// FromXML parses it.
    /// </summary>
    public License OpenLicenceFile()
    {
        var lic = new License();
        
        if (!File.Exists(LicenseFile))
        {
            lic.Result = License.licenseResults.Unlicenced;
            return lic;
        }

        var enc = new BaseEncryption();

        string xml = "";
        try
        {
            xml = enc.FromEncryptedFile(LicenseFile);
        }
        catch (Exception)
        {
            throw new Exception(@"Cannot read license file. Visual requires permission to the windows program data folder.");
        }

        xml = enc.SanitizeXmlString(xml);
        lic.FromXML(xml);

        return lic;
    }

    /// <summary>
    /// Appends twelve random digits to the product ID, e.g. "54" gives fourteen characters such as
    /// "54381726451283".
    /// </summary>
    public string CreateSerialNumber(string ProductID)
    {
        string sNum;
        //Format is 540000000000
        //Where 54 is the ProductID
        sNum = ProductID.ToString();
        int iRand;
        int k;
        for (k = 0; k <= 11; k++)
        {
            // Random.Next excludes its upper bound, so each digit is 1 to 8; 0 and 9 never appear.
            iRand = rand.Next(1, 9);
            sNum = sNum + iRand.ToString();
        }
        return sNum;
    }
}
