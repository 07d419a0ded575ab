namespace IlluminanceSelection.IXRARIXService {

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="IXRARIXService.IXRARIXServiceSoap")]
    public interface IXRARIXServiceSoap {
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetTask", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        IXRARIXApplications_Task GetTask(int id);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/GetTask", ReplyAction="*")]
        System.IAsyncResult BeginGetTask(int id, System.AsyncCallback callback, object asyncState);
        
        IXRARIXApplications_Task EndGetTask(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetTaskParent", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        IXRARIXApplications_Task[] GetTaskParent(int TaskLinkID);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/GetTaskParent", ReplyAction="*")]
        System.IAsyncResult BeginGetTaskParent(int TaskLinkID, System.AsyncCallback callback, object asyncState);
        
        IXRARIXApplications_Task[] EndGetTaskParent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetCombinedTaskResult", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        CombinedResults GetCombinedTaskResult(int id);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/GetCombinedTaskResult", ReplyAction="*")]
        System.IAsyncResult BeginGetCombinedTaskResult(int id, System.AsyncCallback callback, object asyncState);
        
        CombinedResults EndGetCombinedTaskResult(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/Search", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        IXRARIXApplications_Task[] Search(string text);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/Search", ReplyAction="*")]
        System.IAsyncResult BeginSearch(string text, System.AsyncCallback callback, object asyncState);
        
        IXRARIXApplications_Task[] EndSearch(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetApplication", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        IXRARIXApplications_App GetApplication(IXRARIXApplications_Task task);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/GetApplication", ReplyAction="*")]
        System.IAsyncResult BeginGetApplication(IXRARIXApplications_Task task, System.AsyncCallback callback, object asyncState);
        
        IXRARIXApplications_App EndGetApplication(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetApplicationCombined", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        CombinedApplication GetApplicationCombined(IXRARIXApplications_Task task, int age, bool units, string token);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/GetApplicationCombined", ReplyAction="*")]
        System.IAsyncResult BeginGetApplicationCombined(IXRARIXApplications_Task task, int age, bool units, string token, System.AsyncCallback callback, object asyncState);
        
        CombinedApplication EndGetApplicationCombined(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetECat", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        IXRARIXApplications_ECat GetECat(Criteria c);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/GetECat", ReplyAction="*")]
        System.IAsyncResult BeginGetECat(Criteria c, System.AsyncCallback callback, object asyncState);
        
        IXRARIXApplications_ECat EndGetECat(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetNoteText", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string GetNoteText(int NoteID);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/GetNoteText", ReplyAction="*")]
        System.IAsyncResult BeginGetNoteText(int NoteID, System.AsyncCallback callback, object asyncState);
        
        string EndGetNoteText(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetAllNoteText", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string[] GetAllNoteText(int[] Notes, int selectedNoteID);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/GetAllNoteText", ReplyAction="*")]
        System.IAsyncResult BeginGetAllNoteText(int[] Notes, int selectedNoteID, System.AsyncCallback callback, object asyncState);
        
        string[] EndGetAllNoteText(System.IAsyncResult result);
    }
}
