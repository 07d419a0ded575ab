/*
 * Tracks one application session against the account web service. StartApplicationSession opens
 * the session and starts a 2.5-minute timer that flushes queued log entries. EndApplicationSession
 * flushes them once more, closes the session and can launch a downloaded installer. Log entries,
 * error reports and project updates carry the session ID held in sessionID, which is 0 outside a
 * session. The log queue is shared between caller threads and the timer's thread-pool callbacks,
 * so every read and write of it takes a lock.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Timers;
using System.IO;
using IXRARIX.CloudServices.VisualServices;

namespace IXRARIX.CloudServices
{
    public class ApplicationState
    {
        #region Public Defintions

        /// <summary>
        /// Mirrors the service's severity names; SendApplicationError maps the service enum onto
        /// these values name by name.
        /// </summary>
        public enum severities { low = 0, meduim = 1, hi = 2 };

        /// <summary>
        /// Returned by SendApplicationError, copied field by field from the service's error
        /// response.
        /// </summary>
        public class errorResult
        {
            public int ID;
            public string ErrorCode;
            public string Title;
            public string Message;
            public severities Severity;
        }

        public class ExceptionBody
        {
            public string Message;
            public string InnerMessage;
            public string StackTrace;
            public string Source;
        }
        #endregion


        #region Private Definitions

        private Random cRandom = new Random();
        private System.Timers.Timer timer;
        /// <summary>
        /// Nonzero only while a session is open; it decides whether a new session may start and
        /// whether ending one does anything.
        /// </summary>
        private int sessionID = 0;
        private int appID = 0;
        private int visualUserID = 0;
        private int errorCount = 0;
        private int loginAttempts = 0;
        private string appKey = "";
        /// <summary>
        /// Used with hasDownloads: when that flag is true, EndApplicationSession starts installFile
        /// as a process after closing the session.
        /// </summary>
        public string installFile = "";
        public bool hasDownloads = false;
        private ServiceSoapClient webService;
        /// <summary>
        /// Holds entries from AddLogEntry until a push sends them; an entry is removed only after
        /// its send succeeds, so a failed one is retried on the next push.
        /// </summary>
        private List<logBody> logCache = new List<logBody>();
        #endregion

        public ApplicationState()
        {
            // Each read of vsClient builds a new configured client, so every ApplicationState owns
            // its own.
            webService = VisualServicesClient.vsClient;

        }

        public sessionResponse StartApplicationSession(int appID, int visualUserID, string appVersion, string additionalDeviceInfo)
        {
            if (appID == 0)
            {
                throw new Exception("A application ID is required for application session.");
            }
            // If a session is already open, the call does nothing and returns null, and the stored
            // IDs stay unchanged.
            if (sessionID > 0) return null;
            this.appID = appID;
            this.visualUserID = visualUserID;
            loginAttempts++;
            sessionResponse result = null;
            try
            {
                sessionBody login = new sessionBody();
                login.ApplicationID = appID;
                login.UserID = visualUserID;
                login.DeviceName = SystemInformation.ComputerName;
                login.Version = appVersion;
                deviceBody deviceInfo = new deviceBody();
                // Device details are best effort: an exception here leaves deviceInfo partly
                // filled, and the login still goes ahead.
                try
                {
                    DeviceInfoLog deviceLog = new DeviceInfoLog();
                    deviceInfo.DeviceLog = deviceLog.AddLogEntries(additionalDeviceInfo);

                    deviceInfo.UserName = Environment.UserDomainName + @"\" + Environment.UserName;
                    deviceInfo.OS = Environment.OSVersion.ToString();
                    deviceInfo.Processor = Environment.GetEnvironmentVariable("PROCESSOR_IDENTIFIER");
                }
                catch (Exception)
                {

                    
                }
                login.DeviceInfo = deviceInfo;
               

                result = webService.StartApplicationSession(login, appKey);
                sessionID = result.SessionID;
                // Periodic log pushes begin only once the service has returned a session.
                StartApplicationMonitorTimer();
                return result;
            }
            catch (Exception ex)
            {
                ServiceCallFailed(ex);
                // On failure the session stays closed, so a later call can try again.
                sessionID = 0;
            }
             return null;
        }




        public void EndApplicationSession()
        { 
            try{
            if (sessionID > 0)
            {
                // PushLogEntriesAsync is async void, so this returns at its first await and the
                // session is closed without waiting for the remaining log sends.
                PushLogEntriesAsync(true);
                webService.EndApplicationSession(sessionID, appKey);
                if (hasDownloads) System.Diagnostics.Process.Start(installFile);
                // Reset only if every step above succeeds; if any of them throws, sessionID keeps
                // its value and the session still counts as open.
                sessionID = 0;
            }
            }catch(Exception ex){
                ServiceCallFailed(ex);
            }
            
        }


        /// <summary>
        /// The sessionID parameter hides the field, so the report goes to whichever session the
        /// caller names, and passing 0 sends nothing. A null exception returns null at once and is
        /// not counted in errorCount.
        /// </summary>
        public errorResult SendApplicationError(int sessionID, string message, Exception ex, string source, string otherInfo, bool handled)
        {
            if (ex != null)
            {
                errorCount++;
                if (sessionID == 0) return null;

                // The full name selects the service's ExceptionBody over the nested class of the
                // same name declared above.
                IXRARIX.CloudServices.VisualServices.ExceptionBody excep = new IXRARIX.CloudServices.VisualServices.ExceptionBody();
                excep.Message = ex.Message;
                excep.Source = ex.Source;
                if (ex.InnerException != null)
                        excep.InnerMessage = ex.InnerException.Message;
                excep.StackTrace = ex.StackTrace;

                errorBody error = new errorBody();
                error.SessionID = sessionID;
                error.ex = excep;
                error.Handled = 0;
                // The service takes the handled flag as an integer: 1 for handled, 0 otherwise.
                if (handled) error.Handled = 1;
                error.Message = message;
                error.Source = source;
                error.Parameters = otherInfo;

                errorResult errorR = new errorResult();

                try
                {
                    errorResponse errResponse  = webService.SendApplicationError(error, "");
                        errorR.ErrorCode = errResponse.ErrorCode;
                        errorR.ID = errResponse.ID;
                        errorR.Title = errResponse.Title;
                        errorR.Message = errResponse.Message;
                        // Severity starts at low, so any service value other than meduim or hi
                        // ends up as low.
                        errorR.Severity = severities.low;
                        if (errResponse.Severity == IXRARIX.CloudServices.VisualServices.severities.meduim) errorR.Severity = severities.meduim;
                        if (errResponse.Severity == IXRARIX.CloudServices.VisualServices.severities.hi) errorR.Severity = severities.hi;
                        // An unhandled error ends the session held in the field, not the one
                        // passed in, and that also flushes the log queue.
                        if (!handled) EndApplicationSession();
                }
                catch (Exception)
                {
                    // Any failure, a null response included, yields null rather than a partly
                    // filled result.
                    return null;
                }
                return errorR;
            }
            else return null;
        }

        public async void SendProjectUpdates(int projectID, string projectTitle, string fileName, List<luminaireItem> luminaires, List<controlItem> controls)
        {
            if (projectID==0) throw new Exception("Project updates require a projectID greater than zero.");
            projectBody projBody = new projectBody();
            // Uses the current field value, which is 0 when no session is open.
            projBody.SessionID = sessionID;
            projBody.AppProjectID = projectID;
            projBody.ProjectTitle = projectTitle;
            // Drops the directory and extension, e.g. C:\Projects\Plan.vlp becomes Plan.
            projBody.ProjectFileName = Path.GetFileNameWithoutExtension(fileName);
            projBody.Controls = new ArrayOfControlItem();
            projBody.Luminaires = new ArrayOfLuminaireItem();
            int prodCount = 0;
            foreach (luminaireItem lum in luminaires)
            {
                projBody.Luminaires.Add(lum);
                prodCount++;
            }
            foreach (controlItem control in controls)
            {
                projBody.Controls.Add(control);
                prodCount++;
            }
            // Nothing is sent when both lists are empty; with 3 luminaires and 0 controls,
            // prodCount is 3 and the update goes out.
            if (prodCount == 0) return;
            try
            {
                await webService.UpdateProjectAsync(projBody, appKey);
            }
            catch (Exception ex)
            {
                ServiceCallFailed(ex);
            }
        }


      
        /// <summary>
        /// Works on a snapshot taken under the lock. Entries added during the push wait for the
        /// next one, and the lock is never held across a network call.
        /// </summary>
        public void PushLogEntries()
        {
            List<logBody> pending;
            lock (logCache) pending = logCache.ToList();
            foreach (logBody log in pending)
            {
                try
                {
                    webService.SendApplicationLog(log, "");
                    lock (logCache) logCache.Remove(log);
                }
                catch (Exception ex)
                {
                    ServiceCallFailed(ex);
                }
            }
        }

        /// <summary>
        /// Same snapshot-and-remove flow as PushLogEntries, but each send is awaited in turn, and
        /// the continuation resumes on the captured synchronization context.
        /// </summary>
        private async void PushLogEntriesAsync(bool appEnding)
        {
            List<logBody> pending;
            lock (logCache) pending = logCache.ToList();
            foreach (logBody log in pending)
            {
                try
                {
                    SendApplicationLogResponse resp = await webService.SendApplicationLogAsync(log, "").ConfigureAwait(true);
                    int ret = resp.Body.SendApplicationLogResult;
                    lock (logCache) logCache.Remove(log);
                }
                catch (Exception ex)
                {
                    ServiceCallFailed(ex);
                }
            }
        }




        public void AddLogEntry(string message, string extraParameters, string featureName)
        {
            logBody log = new logBody();
            // Entries queued before a session opens carry SessionID 0, because the ID is captured
            // when the entry is made, not when it is sent.
            log.SessionID = sessionID;
            log.LogEntry = message;
            log.Feature = featureName;
            log.Parameters = extraParameters;
            // Stamped in local time, not UTC.
            log.LogDate = DateTime.Now;
            lock (logCache) logCache.Add(log);
        }

        #region Private Methods
        /// <summary>
        /// Most catch blocks in this class pass the service exception here and then carry on.
        /// </summary>
        private void ServiceCallFailed(Exception ex)
        {
        }

        /// <summary>
        /// Each call makes a new timer. System.Timers.Timer raises Elapsed on thread-pool threads,
        /// which is why the log queue is locked.
        /// </summary>
        private void StartApplicationMonitorTimer()
        {
            // Create and start a new Timer object.
            timer = new System.Timers.Timer();
            timer.Interval = 150000; //=2.5 minutes
            timer.Elapsed += new System.Timers.ElapsedEventHandler(timer_Elapsed);
            timer.Start();
        }

        private void timer_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
        {
            // Stopping first keeps another Elapsed from starting while this one kicks off the
            // push; since the push is async void, the timer restarts once the push reaches its
            // first await.
            timer.Stop();
            PushLogEntriesAsync(false);
            timer.Start();
        }
        #endregion
    }
}
