namespace IXRARIX.CloudServices.VisualServices {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="VisualServices.ServiceSoap")]
    public interface ServiceSoap {
        
        // CODEGEN: Parameter 'StartApplicationSessionRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/StartApplicationSession", ReplyAction="*")]
        StartApplicationSessionResponse StartApplicationSession(StartApplicationSessionRequest request);
        
        // CODEGEN: Parameter 'StartApplicationSessionRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/StartApplicationSession", ReplyAction="*")]
        System.Threading.Tasks.Task<StartApplicationSessionResponse> StartApplicationSessionAsync(StartApplicationSessionRequest request);
        
        // CODEGEN: Parameter 'EndApplicationSessionRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/EndApplicationSession", ReplyAction="*")]
        EndApplicationSessionResponse EndApplicationSession(EndApplicationSessionRequest request);
        
        // CODEGEN: Parameter 'EndApplicationSessionRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/EndApplicationSession", ReplyAction="*")]
        System.Threading.Tasks.Task<EndApplicationSessionResponse> EndApplicationSessionAsync(EndApplicationSessionRequest request);
        
        // CODEGEN: Parameter 'SendApplicationErrorRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/SendApplicationError", ReplyAction="*")]
        SendApplicationErrorResponse SendApplicationError(SendApplicationErrorRequest request);
        
        // CODEGEN: Parameter 'SendApplicationErrorRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/SendApplicationError", ReplyAction="*")]
        System.Threading.Tasks.Task<SendApplicationErrorResponse> SendApplicationErrorAsync(SendApplicationErrorRequest request);
        
        // CODEGEN: Parameter 'SendApplicationLogRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/SendApplicationLog", ReplyAction="*")]
        SendApplicationLogResponse SendApplicationLog(SendApplicationLogRequest request);
        
        // CODEGEN: Parameter 'SendApplicationLogRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/SendApplicationLog", ReplyAction="*")]
        System.Threading.Tasks.Task<SendApplicationLogResponse> SendApplicationLogAsync(SendApplicationLogRequest request);

        // CODEGEN: Parameter 'UpdateProjectRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/UpdateProject", ReplyAction="*")]
        UpdateProjectResponse UpdateProject(UpdateProjectRequest request);
        
        // CODEGEN: Parameter 'UpdateProjectRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/UpdateProject", ReplyAction="*")]
        System.Threading.Tasks.Task<UpdateProjectResponse> UpdateProjectAsync(UpdateProjectRequest request);

        // CODEGEN: Parameter 'GetEncContentRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetEncContent", ReplyAction="*")]
        GetEncContentResponse GetEncContent(GetEncContentRequest request);
        
        // CODEGEN: Parameter 'GetEncContentRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetEncContent", ReplyAction="*")]
        System.Threading.Tasks.Task<GetEncContentResponse> GetEncContentAsync(GetEncContentRequest request);
        
        // CODEGEN: Parameter 'usuploadRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/usupload", ReplyAction="*")]
        usuploadResponse usupload(usuploadRequest request);
        
        // CODEGEN: Parameter 'usuploadRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/usupload", ReplyAction="*")]
        System.Threading.Tasks.Task<usuploadResponse> usuploadAsync(usuploadRequest request);
        
        // CODEGEN: Parameter 'historyRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/history", ReplyAction="*")]
        historyResponse history(historyRequest request);
        
        // CODEGEN: Parameter 'historyRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/history", ReplyAction="*")]
        System.Threading.Tasks.Task<historyResponse> historyAsync(historyRequest request);
        
        // CODEGEN: Parameter 'UploadUserPhotometricFileRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/UploadUserPhotometricFile", ReplyAction="*")]
        UploadUserPhotometricFileResponse UploadUserPhotometricFile(UploadUserPhotometricFileRequest request);
        
        // CODEGEN: Parameter 'UploadUserPhotometricFileRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/UploadUserPhotometricFile", ReplyAction="*")]
        System.Threading.Tasks.Task<UploadUserPhotometricFileResponse> UploadUserPhotometricFileAsync(UploadUserPhotometricFileRequest request);
    }
}
