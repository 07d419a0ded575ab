// Stand-in for the account service (ServiceSoap): hands out session IDs and records sessions,
// errors, usage logs, project tracking and uploaded files. It grants nothing (no licence content).
using System.IO;
using System.ServiceModel;
using System.Threading;
using System.Threading.Tasks;
using IXRARIX.CloudServices.VisualServices;

namespace CloudServer
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class AccountService : ServiceSoap
    {
        private readonly CloudHost host;
        private int lastID;

        public AccountService(CloudHost host) { this.host = host; }

        private int NextID() { return Interlocked.Increment(ref lastID); }

        public StartApplicationSessionResponse StartApplicationSession(StartApplicationSessionRequest request)
        {
            var s = request.Body.session;
            int id = NextID();
            host.Record("session", id + " app " + s.ApplicationID + " user " + s.UserID + " version " + s.Version + " device " + s.DeviceName);
            var r = new sessionResponse { SessionID = id, Status = 1, StatusMessage = "OK" };
            return new StartApplicationSessionResponse { Body = new StartApplicationSessionResponseBody { StartApplicationSessionResult = r } };
        }

        public EndApplicationSessionResponse EndApplicationSession(EndApplicationSessionRequest request)
        {
            host.Record("session end", request.Body.sessionID.ToString());
            return new EndApplicationSessionResponse { Body = new EndApplicationSessionResponseBody() };
        }

        public SendApplicationErrorResponse SendApplicationError(SendApplicationErrorRequest request)
        {
            var e = request.Body.error;
            int id = NextID();
            host.Record("error", id + " session " + e.SessionID + " handled " + e.Handled + " " + e.Message + " | " + e.Source + " | " + (e.ex != null ? e.ex.Message : ""));
            var r = new errorResponse { ID = id, ErrorCode = "E" + id, Title = "Error report", Message = "The error has been recorded.", Severity = severities.low };
            return new SendApplicationErrorResponse { Body = new SendApplicationErrorResponseBody { SendApplicationErrorResult = r } };
        }

        public SendApplicationLogResponse SendApplicationLog(SendApplicationLogRequest request)
        {
            var l = request.Body.log;
            host.Record("log", "session " + l.SessionID + " " + l.Feature + " " + l.LogEntry + " " + l.Parameters);
            return new SendApplicationLogResponse { Body = new SendApplicationLogResponseBody { SendApplicationLogResult = NextID() } };
        }

        public UpdateProjectResponse UpdateProject(UpdateProjectRequest request)
        {
            var p = request.Body.project;
            int n = (p.Luminaires != null ? p.Luminaires.Count : 0) + (p.Controls != null ? p.Controls.Count : 0);
            host.Record("project", p.AppProjectID + " " + p.ProjectTitle + " " + p.ProjectFileName + " items " + n);
            return new UpdateProjectResponse { Body = new UpdateProjectResponseBody { UpdateProjectResult = n } };
        }

        public GetEncContentResponse GetEncContent(GetEncContentRequest request)
        {
            host.Record("content request", request.Body.cmd);
            return new GetEncContentResponse { Body = new GetEncContentResponseBody { GetEncContentResult = "" } };
        }

        public usuploadResponse usupload(usuploadRequest request)
        {
            var b = request.Body;
            SaveUpload(Path.GetFileName(b.fileName ?? "upload.txt"), System.Text.Encoding.UTF8.GetBytes(b.content ?? ""));
            return new usuploadResponse { Body = new usuploadResponseBody { usuploadResult = "" } };
        }

        public historyResponse history(historyRequest request)
        {
            host.Record("history", request.Body.content);
            return new historyResponse { Body = new historyResponseBody { historyResult = "" } };
        }

        public UploadUserPhotometricFileResponse UploadUserPhotometricFile(UploadUserPhotometricFileRequest request)
        {
            int id = NextID();
            SaveUpload("photometry_" + id + "_user" + request.Body.userID + ".dat", request.Body.fileBlob ?? new byte[0]);
            return new UploadUserPhotometricFileResponse { Body = new UploadUserPhotometricFileResponseBody { UploadUserPhotometricFileResult = id } };
        }

        private void SaveUpload(string name, byte[] bytes)
        {
            string dir = Path.Combine(host.RecordsFolder, "uploads");
            Directory.CreateDirectory(dir);
            File.WriteAllBytes(Path.Combine(dir, name), bytes);
            host.Record("upload", name + " " + bytes.Length + " bytes");
        }

        public Task<StartApplicationSessionResponse> StartApplicationSessionAsync(StartApplicationSessionRequest r) { return Task.FromResult(StartApplicationSession(r)); }
        public Task<EndApplicationSessionResponse> EndApplicationSessionAsync(EndApplicationSessionRequest r) { return Task.FromResult(EndApplicationSession(r)); }
        public Task<SendApplicationErrorResponse> SendApplicationErrorAsync(SendApplicationErrorRequest r) { return Task.FromResult(SendApplicationError(r)); }
        public Task<SendApplicationLogResponse> SendApplicationLogAsync(SendApplicationLogRequest r) { return Task.FromResult(SendApplicationLog(r)); }
        public Task<UpdateProjectResponse> UpdateProjectAsync(UpdateProjectRequest r) { return Task.FromResult(UpdateProject(r)); }
        public Task<GetEncContentResponse> GetEncContentAsync(GetEncContentRequest r) { return Task.FromResult(GetEncContent(r)); }
        public Task<usuploadResponse> usuploadAsync(usuploadRequest r) { return Task.FromResult(usupload(r)); }
        public Task<historyResponse> historyAsync(historyRequest r) { return Task.FromResult(history(r)); }
        public Task<UploadUserPhotometricFileResponse> UploadUserPhotometricFileAsync(UploadUserPhotometricFileRequest r) { return Task.FromResult(UploadUserPhotometricFile(r)); }
    }
}
