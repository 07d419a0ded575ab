// Message and data types of the account service (ServiceSoap), written from its operations and
// from the members ApplicationState and its callers use.
namespace IXRARIX.CloudServices.VisualServices {
    using System.Collections.Generic;
    using System.Runtime.Serialization;
    using System.ServiceModel;

    /// <summary>
    /// With IsWrapped=false no element named after the message class is written. The single body
    /// member becomes the whole SOAP body, so its Name attribute, not the class name, sets the root
    /// element sent. Every request and response class that follows repeats this pattern.
    /// </summary>
    [MessageContract(IsWrapped=false)]
    public class StartApplicationSessionRequest {
        /// <summary>
        /// This is the only body part. The Name and Namespace here must match the operation element
        /// the service expects, so changing either one changes the call on the wire even though the
        /// C# member is still called Body.
        /// </summary>
        [MessageBodyMember(Name="StartApplicationSession", Namespace="http://tempuri.org/", Order=0)]
        public StartApplicationSessionRequestBody Body;
    }

    /// <summary>
    /// Data members are written in the sequence of their Order values, not in declaration or
    /// alphabetical order. Renumbering Order therefore changes the element sequence the service has
    /// to parse.
    /// </summary>
    [DataContract(Namespace="http://tempuri.org/")]
    public class StartApplicationSessionRequestBody {
        /// <summary>
        /// EmitDefaultValue=false means a null session is left out of the message entirely instead
        /// of being sent as an empty or nil element.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=0)]
        public sessionBody session;
        [DataMember(EmitDefaultValue=false, Order=1)]
        public string appKey;
    }

    [MessageContract(IsWrapped=false)]
    public class StartApplicationSessionResponse {
        [MessageBodyMember(Name="StartApplicationSessionResponse", Namespace="http://tempuri.org/", Order=0)]
        public StartApplicationSessionResponseBody Body;
    }

    [DataContract(Namespace="http://tempuri.org/")]
    public class StartApplicationSessionResponseBody {
        [DataMember(EmitDefaultValue=false, Order=0)]
        public sessionResponse StartApplicationSessionResult;
    }

    [MessageContract(IsWrapped=false)]
    public class EndApplicationSessionRequest {
        [MessageBodyMember(Name="EndApplicationSession", Namespace="http://tempuri.org/", Order=0)]
        public EndApplicationSessionRequestBody Body;
    }

    [DataContract(Namespace="http://tempuri.org/")]
    public class EndApplicationSessionRequestBody {
        /// <summary>
        /// This member has no EmitDefaultValue setting, so the int is always written, even when it
        /// is 0.
        /// </summary>
        [DataMember(Order=0)]
        public int sessionID;
        [DataMember(EmitDefaultValue=false, Order=1)]
        public string appKey;
    }

    [MessageContract(IsWrapped=false)]
    public class EndApplicationSessionResponse {
        [MessageBodyMember(Name="EndApplicationSessionResponse", Namespace="http://tempuri.org/", Order=0)]
        public EndApplicationSessionResponseBody Body;
    }

    /// <summary>
    /// This type has no members. The response is an empty element, and the caller gets no data back
    /// beyond the call returning.
    /// </summary>
    [DataContract(Namespace="http://tempuri.org/")]
    public class EndApplicationSessionResponseBody {
    }

    [MessageContract(IsWrapped=false)]
    public class SendApplicationErrorRequest {
        [MessageBodyMember(Name="SendApplicationError", Namespace="http://tempuri.org/", Order=0)]
        public SendApplicationErrorRequestBody Body;
    }

    [DataContract(Namespace="http://tempuri.org/")]
    public class SendApplicationErrorRequestBody {
        /// <summary>
        /// The error travels as a nested errorBody contract, and its own members are serialized
        /// inside this element in their own Order.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=0)]
        public errorBody error;
        [DataMember(EmitDefaultValue=false, Order=1)]
        public string appKey;
    }

    [MessageContract(IsWrapped=false)]
    public class SendApplicationErrorResponse {
        [MessageBodyMember(Name="SendApplicationErrorResponse", Namespace="http://tempuri.org/", Order=0)]
        public SendApplicationErrorResponseBody Body;
    }

    [DataContract(Namespace="http://tempuri.org/")]
    public class SendApplicationErrorResponseBody {
        [DataMember(EmitDefaultValue=false, Order=0)]
        public errorResponse SendApplicationErrorResult;
    }

    [MessageContract(IsWrapped=false)]
    public class SendApplicationLogRequest {
        [MessageBodyMember(Name="SendApplicationLog", Namespace="http://tempuri.org/", Order=0)]
        public SendApplicationLogRequestBody Body;
    }

    [DataContract(Namespace="http://tempuri.org/")]
    public class SendApplicationLogRequestBody {
        [DataMember(EmitDefaultValue=false, Order=0)]
        public logBody log;
        [DataMember(EmitDefaultValue=false, Order=1)]
        public string appKey;
    }

    [MessageContract(IsWrapped=false)]
    public class SendApplicationLogResponse {
        [MessageBodyMember(Name="SendApplicationLogResponse", Namespace="http://tempuri.org/", Order=0)]
        public SendApplicationLogResponseBody Body;
    }

    [DataContract(Namespace="http://tempuri.org/")]
    public class SendApplicationLogResponseBody {
        /// <summary>
        /// The int result is always present when the service writes it. If the element is missing,
        /// the serializer leaves the field at 0.
        /// </summary>
        [DataMember(Order=0)]
        public int SendApplicationLogResult;
    }

    [MessageContract(IsWrapped=false)]
    public class UpdateProjectRequest {
        [MessageBodyMember(Name="UpdateProject", Namespace="http://tempuri.org/", Order=0)]
        public UpdateProjectRequestBody Body;
    }

    [DataContract(Namespace="http://tempuri.org/")]
    public class UpdateProjectRequestBody {
        [DataMember(EmitDefaultValue=false, Order=0)]
        public projectBody project;
        [DataMember(EmitDefaultValue=false, Order=1)]
        public string appKey;
    }

    [MessageContract(IsWrapped=false)]
    public class UpdateProjectResponse {
        [MessageBodyMember(Name="UpdateProjectResponse", Namespace="http://tempuri.org/", Order=0)]
        public UpdateProjectResponseBody Body;
    }

    [DataContract(Namespace="http://tempuri.org/")]
    public class UpdateProjectResponseBody {
        [DataMember(Order=0)]
        public int UpdateProjectResult;
    }

    [MessageContract(IsWrapped=false)]
    public class GetEncContentRequest {
        [MessageBodyMember(Name="GetEncContent", Namespace="http://tempuri.org/", Order=0)]
        public GetEncContentRequestBody Body;
    }

    [DataContract(Namespace="http://tempuri.org/")]
    public class GetEncContentRequestBody {
        /// <summary>
        /// Like usupload, history and UploadUserPhotometricFile, this request carries no appKey.
        /// Only the session, error, log and project requests send one.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=0)]
        public string cmd;
        [DataMember(EmitDefaultValue=false, Order=1)]
        public string param;
    }

    [MessageContract(IsWrapped=false)]
    public class GetEncContentResponse {
        [MessageBodyMember(Name="GetEncContentResponse", Namespace="http://tempuri.org/", Order=0)]
        public GetEncContentResponseBody Body;
    }

    [DataContract(Namespace="http://tempuri.org/")]
    public class GetEncContentResponseBody {
        /// <summary>
        /// A null result here means the element was absent, since null strings are neither written
        /// nor given a value on read.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=0)]
        public string GetEncContentResult;
    }

    [MessageContract(IsWrapped=false)]
    public class usuploadRequest {
        [MessageBodyMember(Name="usupload", Namespace="http://tempuri.org/", Order=0)]
        public usuploadRequestBody Body;
    }

    [DataContract(Namespace="http://tempuri.org/")]
    public class usuploadRequestBody {
        [DataMember(EmitDefaultValue=false, Order=0)]
        public string fileName;
        [DataMember(EmitDefaultValue=false, Order=1)]
        public string content;
        /// <summary>
        /// LicDetID has no EmitDefaultValue=false, so 0 is sent as a real value between content and
        /// fileDate rather than dropped.
        /// </summary>
        [DataMember(Order=2)]
        public int LicDetID;
        /// <summary>
        /// fileDate is a plain string, so whatever text the caller builds is sent unchanged, with
        /// no DateTime conversion at this layer.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=3)]
        public string fileDate;
    }

    [MessageContract(IsWrapped=false)]
    public class usuploadResponse {
        [MessageBodyMember(Name="usuploadResponse", Namespace="http://tempuri.org/", Order=0)]
        public usuploadResponseBody Body;
    }

    [DataContract(Namespace="http://tempuri.org/")]
    public class usuploadResponseBody {
        /// <summary>
        /// Like the other string results, this field is null when the response carries no
        /// usuploadResult element.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=0)]
        public string usuploadResult;
    }

    [MessageContract(IsWrapped=false)]
    public class historyRequest {
        [MessageBodyMember(Name="history", Namespace="http://tempuri.org/", Order=0)]
        public historyRequestBody Body;
    }

    [DataContract(Namespace="http://tempuri.org/")]
    public class historyRequestBody {
        [DataMember(EmitDefaultValue=false, Order=0)]
        public string content;
    }

    [MessageContract(IsWrapped=false)]
    public class historyResponse {
        [MessageBodyMember(Name="historyResponse", Namespace="http://tempuri.org/", Order=0)]
        public historyResponseBody Body;
    }

    [DataContract(Namespace="http://tempuri.org/")]
    public class historyResponseBody {
        [DataMember(EmitDefaultValue=false, Order=0)]
        public string historyResult;
    }

    [MessageContract(IsWrapped=false)]
    public class UploadUserPhotometricFileRequest {
        [MessageBodyMember(Name="UploadUserPhotometricFile", Namespace="http://tempuri.org/", Order=0)]
        public UploadUserPhotometricFileRequestBody Body;
    }

    [DataContract(Namespace="http://tempuri.org/")]
    public class UploadUserPhotometricFileRequestBody {
        [DataMember(Order=0)]
        public int userID;
        /// <summary>
        /// DataContractSerializer writes a byte array as one base64 text element, which is four
        /// characters for every three bytes, so a 300-byte file goes out as 400 characters. A null
        /// array is omitted.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=1)]
        public byte[] fileBlob;
    }

    [MessageContract(IsWrapped=false)]
    public class UploadUserPhotometricFileResponse {
        [MessageBodyMember(Name="UploadUserPhotometricFileResponse", Namespace="http://tempuri.org/", Order=0)]
        public UploadUserPhotometricFileResponseBody Body;
    }

    [DataContract(Namespace="http://tempuri.org/")]
    public class UploadUserPhotometricFileResponseBody {
        [DataMember(Order=0)]
        public int UploadUserPhotometricFileResult;
    }

    /// <summary>
    /// Each member has EnumMember without a Value, so the member name itself (low, meduim, hi) is
    /// the text on the wire. Renaming a member changes what is sent and accepted, and a text value
    /// matching no name fails deserialization.
    /// </summary>
    [DataContract(Name="severities", Namespace="http://tempuri.org/")]
    public enum severities : int {
        [EnumMember()]
        low = 0,
        [EnumMember()]
        meduim = 1,
        [EnumMember()]
        hi = 2,
    }

    /// <summary>
    /// ItemName makes each child element luminaireItem inside an ArrayOfLuminaireItem element.
    /// Deriving from List&lt;T&gt; lets callers build the collection with Add.
    /// </summary>
    [CollectionDataContract(Name="ArrayOfLuminaireItem", Namespace="http://tempuri.org/", ItemName="luminaireItem")]
    public class ArrayOfLuminaireItem : List<luminaireItem> {
    }

    [CollectionDataContract(Name="ArrayOfControlItem", Namespace="http://tempuri.org/", ItemName="controlItem")]
    public class ArrayOfControlItem : List<controlItem> {
    }

    /// <summary>
    /// DataMember sits on auto-properties here rather than fields, so the serializer reads and
    /// writes through their getters and setters.
    /// </summary>
    [DataContract(Name="sessionResponse", Namespace="http://tempuri.org/")]
    public class sessionResponse {
        [DataMember(Order=0)]
        public int SessionID { get; set; }
        [DataMember(Order=1)]
        public int Status { get; set; }
        [DataMember(EmitDefaultValue=false, Order=2)]
        public string StatusMessage { get; set; }
        /// <summary>
        /// HasNewerVersion is a bool with no EmitDefaultValue=false, so it is always written, false
        /// included. NewVersion, DownloadURL and ReleaseNotes below are left out when null.
        /// </summary>
        [DataMember(Order=3)]
        public bool HasNewerVersion { get; set; }
        [DataMember(EmitDefaultValue=false, Order=4)]
        public string NewVersion { get; set; }
        [DataMember(EmitDefaultValue=false, Order=5)]
        public string DownloadURL { get; set; }
        [DataMember(EmitDefaultValue=false, Order=6)]
        public string ReleaseNotes { get; set; }
    }

    /// <summary>
    /// All four strings are optional on the wire, and any left null is simply absent from the
    /// ExceptionBody element.
    /// </summary>
    [DataContract(Name="ExceptionBody", Namespace="http://tempuri.org/")]
    public class ExceptionBody {
        [DataMember(EmitDefaultValue=false, Order=0)]
        public string Message { get; set; }
        [DataMember(EmitDefaultValue=false, Order=1)]
        public string InnerMessage { get; set; }
        [DataMember(EmitDefaultValue=false, Order=2)]
        public string StackTrace { get; set; }
        [DataMember(EmitDefaultValue=false, Order=3)]
        public string Source { get; set; }
    }

    [DataContract(Name="errorBody", Namespace="http://tempuri.org/")]
    public class errorBody {
        /// <summary>
        /// SessionID is always written, so an unset value still goes out as 0.
        /// </summary>
        [DataMember(Order=0)]
        public int SessionID { get; set; }
        [DataMember(EmitDefaultValue=false, Order=1)]
        public ExceptionBody ex { get; set; }
        /// <summary>
        /// Handled is declared as an int, not a bool, and is always sent, 0 included.
        /// </summary>
        [DataMember(Order=2)]
        public int Handled { get; set; }
        [DataMember(EmitDefaultValue=false, Order=3)]
        public string Message { get; set; }
        [DataMember(EmitDefaultValue=false, Order=4)]
        public string Source { get; set; }
        [DataMember(EmitDefaultValue=false, Order=5)]
        public string Parameters { get; set; }
    }

    [DataContract(Name="errorResponse", Namespace="http://tempuri.org/")]
    public class errorResponse {
        [DataMember(Order=0)]
        public int ID { get; set; }
        [DataMember(EmitDefaultValue=false, Order=1)]
        public string ErrorCode { get; set; }
        [DataMember(EmitDefaultValue=false, Order=2)]
        public string Title { get; set; }
        [DataMember(EmitDefaultValue=false, Order=3)]
        public string Message { get; set; }
        /// <summary>
        /// Severity is always written as one of the severities names. An unset value goes out as
        /// low, because low is 0.
        /// </summary>
        [DataMember(Order=4)]
        public severities Severity { get; set; }
    }

    [DataContract(Name="logBody", Namespace="http://tempuri.org/")]
    public class logBody {
        [DataMember(Order=0)]
        public int SessionID { get; set; }
        [DataMember(EmitDefaultValue=false, Order=1)]
        public string LogEntry { get; set; }
        [DataMember(EmitDefaultValue=false, Order=2)]
        public string Feature { get; set; }
        [DataMember(EmitDefaultValue=false, Order=3)]
        public string Parameters { get; set; }
        /// <summary>
        /// LogDate is always emitted. If it is left unset it is DateTime.MinValue, which is still
        /// serialized as a date value.
        /// </summary>
        [DataMember(Order=4)]
        public System.DateTime LogDate { get; set; }
    }

    [DataContract(Name="projectBody", Namespace="http://tempuri.org/")]
    public class projectBody {
        /// <summary>
        /// SessionID and AppProjectID are both plain ints, so each is always sent, with 0 when
        /// unset.
        /// </summary>
        [DataMember(Order=0)]
        public int SessionID { get; set; }
        [DataMember(Order=1)]
        public int AppProjectID { get; set; }
        [DataMember(EmitDefaultValue=false, Order=2)]
        public string ProjectTitle { get; set; }
        [DataMember(EmitDefaultValue=false, Order=3)]
        public string ProjectFileName { get; set; }
        /// <summary>
        /// A null list is left out, while an empty list is sent as an empty ArrayOfLuminaireItem
        /// element, so the two cases differ on the wire. Controls below works the same way.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=4)]
        public ArrayOfLuminaireItem Luminaires { get; set; }
        [DataMember(EmitDefaultValue=false, Order=5)]
        public ArrayOfControlItem Controls { get; set; }
    }

    [DataContract(Name="luminaireItem", Namespace="http://tempuri.org/")]
    public class luminaireItem {
        /// <summary>
        /// The int and bool members always go out, so a luminaire with no photometry set sends
        /// PhotometryID 0 and HasPole false.
        /// </summary>
        [DataMember(Order=0)]
        public int PhotometryID { get; set; }
        [DataMember(EmitDefaultValue=false, Order=1)]
        public string Catalog { get; set; }
        [DataMember(Order=2)]
        public int SeriesID { get; set; }
        [DataMember(EmitDefaultValue=false, Order=3)]
        public string Manufac { get; set; }
        [DataMember(Order=4)]
        public int Quantity { get; set; }
        [DataMember(Order=5)]
        public int QuantityPer { get; set; }
        [DataMember(Order=6)]
        public bool HasPole { get; set; }
    }

    /// <summary>
    /// Catalog and Manufac are dropped when null, but Quantity is always sent. An item with only a
    /// quantity still appears as a controlItem element.
    /// </summary>
    [DataContract(Name="controlItem", Namespace="http://tempuri.org/")]
    public class controlItem {
        [DataMember(EmitDefaultValue=false, Order=0)]
        public string Catalog { get; set; }
        [DataMember(EmitDefaultValue=false, Order=1)]
        public string Manufac { get; set; }
        [DataMember(Order=2)]
        public int Quantity { get; set; }
    }
}
