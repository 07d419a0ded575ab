#pragma warning disable 1591

namespace IlluminanceSelection.IXRARIXService {
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class ESServiceSoapClient : System.ServiceModel.ClientBase<IXRARIXServiceSoap>, IXRARIXServiceSoap {
        
        private System.ServiceModel.ClientBase<IXRARIXServiceSoap>.BeginOperationDelegate onBeginGetTaskDelegate;
        
        private System.ServiceModel.ClientBase<IXRARIXServiceSoap>.EndOperationDelegate onEndGetTaskDelegate;
        
        private System.Threading.SendOrPostCallback onGetTaskCompletedDelegate;
        
        private System.ServiceModel.ClientBase<IXRARIXServiceSoap>.BeginOperationDelegate onBeginGetTaskParentDelegate;
        
        private System.ServiceModel.ClientBase<IXRARIXServiceSoap>.EndOperationDelegate onEndGetTaskParentDelegate;
        
        private System.Threading.SendOrPostCallback onGetTaskParentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<IXRARIXServiceSoap>.BeginOperationDelegate onBeginGetCombinedTaskResultDelegate;
        
        private System.ServiceModel.ClientBase<IXRARIXServiceSoap>.EndOperationDelegate onEndGetCombinedTaskResultDelegate;
        
        private System.Threading.SendOrPostCallback onGetCombinedTaskResultCompletedDelegate;
        
        private System.ServiceModel.ClientBase<IXRARIXServiceSoap>.BeginOperationDelegate onBeginSearchDelegate;
        
        private System.ServiceModel.ClientBase<IXRARIXServiceSoap>.EndOperationDelegate onEndSearchDelegate;
        
        private System.Threading.SendOrPostCallback onSearchCompletedDelegate;
        
        private System.ServiceModel.ClientBase<IXRARIXServiceSoap>.BeginOperationDelegate onBeginGetApplicationDelegate;
        
        private System.ServiceModel.ClientBase<IXRARIXServiceSoap>.EndOperationDelegate onEndGetApplicationDelegate;
        
        private System.Threading.SendOrPostCallback onGetApplicationCompletedDelegate;
        
        private System.ServiceModel.ClientBase<IXRARIXServiceSoap>.BeginOperationDelegate onBeginGetApplicationCombinedDelegate;
        
        private System.ServiceModel.ClientBase<IXRARIXServiceSoap>.EndOperationDelegate onEndGetApplicationCombinedDelegate;
        
        private System.Threading.SendOrPostCallback onGetApplicationCombinedCompletedDelegate;
        
        private System.ServiceModel.ClientBase<IXRARIXServiceSoap>.BeginOperationDelegate onBeginGetECatDelegate;
        
        private System.ServiceModel.ClientBase<IXRARIXServiceSoap>.EndOperationDelegate onEndGetECatDelegate;
        
        private System.Threading.SendOrPostCallback onGetECatCompletedDelegate;
        
        private System.ServiceModel.ClientBase<IXRARIXServiceSoap>.BeginOperationDelegate onBeginGetNoteTextDelegate;
        
        private System.ServiceModel.ClientBase<IXRARIXServiceSoap>.EndOperationDelegate onEndGetNoteTextDelegate;
        
        private System.Threading.SendOrPostCallback onGetNoteTextCompletedDelegate;
        
        private System.ServiceModel.ClientBase<IXRARIXServiceSoap>.BeginOperationDelegate onBeginGetAllNoteTextDelegate;
        
        private System.ServiceModel.ClientBase<IXRARIXServiceSoap>.EndOperationDelegate onEndGetAllNoteTextDelegate;
        
        private System.Threading.SendOrPostCallback onGetAllNoteTextCompletedDelegate;

		public ESServiceSoapClient() {
        }
        
        public ESServiceSoapClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public ESServiceSoapClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public ESServiceSoapClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public ESServiceSoapClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }

        public event System.EventHandler<GetTaskCompletedEventArgs> GetTaskCompleted;

        public event System.EventHandler<GetTaskParentCompletedEventArgs> GetTaskParentCompleted;

        public event System.EventHandler<GetCombinedTaskResultCompletedEventArgs> GetCombinedTaskResultCompleted;

        public event System.EventHandler<SearchCompletedEventArgs> SearchCompleted;

        public event System.EventHandler<GetApplicationCompletedEventArgs> GetApplicationCompleted;

        public event System.EventHandler<GetApplicationCombinedCompletedEventArgs> GetApplicationCombinedCompleted;

        public event System.EventHandler<GetECatCompletedEventArgs> GetECatCompleted;

        public event System.EventHandler<GetNoteTextCompletedEventArgs> GetNoteTextCompleted;

        public event System.EventHandler<GetAllNoteTextCompletedEventArgs> GetAllNoteTextCompleted;

		public IXRARIXApplications_Task GetTask(int id) {
            return base.Channel.GetTask(id);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetTask(int id, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetTask(id, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public IXRARIXApplications_Task EndGetTask(System.IAsyncResult result) {
            return base.Channel.EndGetTask(result);
        }
        
        private System.IAsyncResult OnBeginGetTask(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int id = ((int)(inValues[0]));
            return this.BeginGetTask(id, callback, asyncState);
        }
        
        private object[] OnEndGetTask(System.IAsyncResult result) {
            IXRARIXApplications_Task retVal = this.EndGetTask(result);
            return new object[] {
                    retVal};
        }
        
        private void OnGetTaskCompleted(object state) {
            if ((this.GetTaskCompleted != null)) {
                System.ServiceModel.ClientBase<IXRARIXServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IXRARIXServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetTaskCompleted(this, new GetTaskCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void GetTaskAsync(int id) {
            this.GetTaskAsync(id, null);
        }
        
        public void GetTaskAsync(int id, object userState) {
            if ((this.onBeginGetTaskDelegate == null)) {
                this.onBeginGetTaskDelegate = new System.ServiceModel.ClientBase<IXRARIXServiceSoap>.BeginOperationDelegate(this.OnBeginGetTask);
            }
            if ((this.onEndGetTaskDelegate == null)) {
                this.onEndGetTaskDelegate = new System.ServiceModel.ClientBase<IXRARIXServiceSoap>.EndOperationDelegate(this.OnEndGetTask);
            }
            if ((this.onGetTaskCompletedDelegate == null)) {
                this.onGetTaskCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetTaskCompleted);
            }
            base.InvokeAsync(this.onBeginGetTaskDelegate, new object[] {
                        id}, this.onEndGetTaskDelegate, this.onGetTaskCompletedDelegate, userState);
        }
        
        public IXRARIXApplications_Task[] GetTaskParent(int TaskLinkID) {
            return base.Channel.GetTaskParent(TaskLinkID);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetTaskParent(int TaskLinkID, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetTaskParent(TaskLinkID, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public IXRARIXApplications_Task[] EndGetTaskParent(System.IAsyncResult result) {
            return base.Channel.EndGetTaskParent(result);
        }
        
        private System.IAsyncResult OnBeginGetTaskParent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int TaskLinkID = ((int)(inValues[0]));
            return this.BeginGetTaskParent(TaskLinkID, callback, asyncState);
        }
        
        private object[] OnEndGetTaskParent(System.IAsyncResult result) {
            IXRARIXApplications_Task[] retVal = this.EndGetTaskParent(result);
            return new object[] {
                    retVal};
        }
        
        private void OnGetTaskParentCompleted(object state) {
            if ((this.GetTaskParentCompleted != null)) {
                System.ServiceModel.ClientBase<IXRARIXServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IXRARIXServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetTaskParentCompleted(this, new GetTaskParentCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void GetTaskParentAsync(int TaskLinkID) {
            this.GetTaskParentAsync(TaskLinkID, null);
        }
        
        public void GetTaskParentAsync(int TaskLinkID, object userState) {
            if ((this.onBeginGetTaskParentDelegate == null)) {
                this.onBeginGetTaskParentDelegate = new System.ServiceModel.ClientBase<IXRARIXServiceSoap>.BeginOperationDelegate(this.OnBeginGetTaskParent);
            }
            if ((this.onEndGetTaskParentDelegate == null)) {
                this.onEndGetTaskParentDelegate = new System.ServiceModel.ClientBase<IXRARIXServiceSoap>.EndOperationDelegate(this.OnEndGetTaskParent);
            }
            if ((this.onGetTaskParentCompletedDelegate == null)) {
                this.onGetTaskParentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetTaskParentCompleted);
            }
            base.InvokeAsync(this.onBeginGetTaskParentDelegate, new object[] {
                        TaskLinkID}, this.onEndGetTaskParentDelegate, this.onGetTaskParentCompletedDelegate, userState);
        }
        
        public CombinedResults GetCombinedTaskResult(int id) {
            return base.Channel.GetCombinedTaskResult(id);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetCombinedTaskResult(int id, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetCombinedTaskResult(id, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public CombinedResults EndGetCombinedTaskResult(System.IAsyncResult result) {
            return base.Channel.EndGetCombinedTaskResult(result);
        }
        
        private System.IAsyncResult OnBeginGetCombinedTaskResult(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int id = ((int)(inValues[0]));
            return this.BeginGetCombinedTaskResult(id, callback, asyncState);
        }
        
        private object[] OnEndGetCombinedTaskResult(System.IAsyncResult result) {
            CombinedResults retVal = this.EndGetCombinedTaskResult(result);
            return new object[] {
                    retVal};
        }
        
        private void OnGetCombinedTaskResultCompleted(object state) {
            if ((this.GetCombinedTaskResultCompleted != null)) {
                System.ServiceModel.ClientBase<IXRARIXServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IXRARIXServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetCombinedTaskResultCompleted(this, new GetCombinedTaskResultCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void GetCombinedTaskResultAsync(int id) {
            this.GetCombinedTaskResultAsync(id, null);
        }
        
        public void GetCombinedTaskResultAsync(int id, object userState) {
            if ((this.onBeginGetCombinedTaskResultDelegate == null)) {
                this.onBeginGetCombinedTaskResultDelegate = new System.ServiceModel.ClientBase<IXRARIXServiceSoap>.BeginOperationDelegate(this.OnBeginGetCombinedTaskResult);
            }
            if ((this.onEndGetCombinedTaskResultDelegate == null)) {
                this.onEndGetCombinedTaskResultDelegate = new System.ServiceModel.ClientBase<IXRARIXServiceSoap>.EndOperationDelegate(this.OnEndGetCombinedTaskResult);
            }
            if ((this.onGetCombinedTaskResultCompletedDelegate == null)) {
                this.onGetCombinedTaskResultCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetCombinedTaskResultCompleted);
            }
            base.InvokeAsync(this.onBeginGetCombinedTaskResultDelegate, new object[] {
                        id}, this.onEndGetCombinedTaskResultDelegate, this.onGetCombinedTaskResultCompletedDelegate, userState);
        }
        
        public IXRARIXApplications_Task[] Search(string text) {
            return base.Channel.Search(text);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSearch(string text, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSearch(text, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public IXRARIXApplications_Task[] EndSearch(System.IAsyncResult result) {
            return base.Channel.EndSearch(result);
        }
        
        private System.IAsyncResult OnBeginSearch(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string text = ((string)(inValues[0]));
            return this.BeginSearch(text, callback, asyncState);
        }
        
        private object[] OnEndSearch(System.IAsyncResult result) {
            IXRARIXApplications_Task[] retVal = this.EndSearch(result);
            return new object[] {
                    retVal};
        }
        
        private void OnSearchCompleted(object state) {
            if ((this.SearchCompleted != null)) {
                System.ServiceModel.ClientBase<IXRARIXServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IXRARIXServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.SearchCompleted(this, new SearchCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void SearchAsync(string text) {
            this.SearchAsync(text, null);
        }
        
        public void SearchAsync(string text, object userState) {
            if ((this.onBeginSearchDelegate == null)) {
                this.onBeginSearchDelegate = new System.ServiceModel.ClientBase<IXRARIXServiceSoap>.BeginOperationDelegate(this.OnBeginSearch);
            }
            if ((this.onEndSearchDelegate == null)) {
                this.onEndSearchDelegate = new System.ServiceModel.ClientBase<IXRARIXServiceSoap>.EndOperationDelegate(this.OnEndSearch);
            }
            if ((this.onSearchCompletedDelegate == null)) {
                this.onSearchCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSearchCompleted);
            }
            base.InvokeAsync(this.onBeginSearchDelegate, new object[] {
                        text}, this.onEndSearchDelegate, this.onSearchCompletedDelegate, userState);
        }
        
        public IXRARIXApplications_App GetApplication(IXRARIXApplications_Task task) {
            return base.Channel.GetApplication(task);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetApplication(IXRARIXApplications_Task task, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetApplication(task, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public IXRARIXApplications_App EndGetApplication(System.IAsyncResult result) {
            return base.Channel.EndGetApplication(result);
        }
        
        private System.IAsyncResult OnBeginGetApplication(object[] inValues, System.AsyncCallback callback, object asyncState) {
            IXRARIXApplications_Task task = ((IXRARIXApplications_Task)(inValues[0]));
            return this.BeginGetApplication(task, callback, asyncState);
        }
        
        private object[] OnEndGetApplication(System.IAsyncResult result) {
            IXRARIXApplications_App retVal = this.EndGetApplication(result);
            return new object[] {
                    retVal};
        }
        
        private void OnGetApplicationCompleted(object state) {
            if ((this.GetApplicationCompleted != null)) {
                System.ServiceModel.ClientBase<IXRARIXServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IXRARIXServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetApplicationCompleted(this, new GetApplicationCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void GetApplicationAsync(IXRARIXApplications_Task task) {
            this.GetApplicationAsync(task, null);
        }
        
        public void GetApplicationAsync(IXRARIXApplications_Task task, object userState) {
            if ((this.onBeginGetApplicationDelegate == null)) {
                this.onBeginGetApplicationDelegate = new System.ServiceModel.ClientBase<IXRARIXServiceSoap>.BeginOperationDelegate(this.OnBeginGetApplication);
            }
            if ((this.onEndGetApplicationDelegate == null)) {
                this.onEndGetApplicationDelegate = new System.ServiceModel.ClientBase<IXRARIXServiceSoap>.EndOperationDelegate(this.OnEndGetApplication);
            }
            if ((this.onGetApplicationCompletedDelegate == null)) {
                this.onGetApplicationCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetApplicationCompleted);
            }
            base.InvokeAsync(this.onBeginGetApplicationDelegate, new object[] {
                        task}, this.onEndGetApplicationDelegate, this.onGetApplicationCompletedDelegate, userState);
        }
        
        public CombinedApplication GetApplicationCombined(IXRARIXApplications_Task task, int age, bool units, string token) {
            return base.Channel.GetApplicationCombined(task, age, units, token);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetApplicationCombined(IXRARIXApplications_Task task, int age, bool units, string token, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetApplicationCombined(task, age, units, token, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public CombinedApplication EndGetApplicationCombined(System.IAsyncResult result) {
            return base.Channel.EndGetApplicationCombined(result);
        }
        
        private System.IAsyncResult OnBeginGetApplicationCombined(object[] inValues, System.AsyncCallback callback, object asyncState) {
            IXRARIXApplications_Task task = ((IXRARIXApplications_Task)(inValues[0]));
            int age = ((int)(inValues[1]));
            bool units = ((bool)(inValues[2]));
            string token = ((string)(inValues[3]));
            return this.BeginGetApplicationCombined(task, age, units, token, callback, asyncState);
        }
        
        private object[] OnEndGetApplicationCombined(System.IAsyncResult result) {
            CombinedApplication retVal = this.EndGetApplicationCombined(result);
            return new object[] {
                    retVal};
        }
        
        private void OnGetApplicationCombinedCompleted(object state) {
            if ((this.GetApplicationCombinedCompleted != null)) {
                System.ServiceModel.ClientBase<IXRARIXServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IXRARIXServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetApplicationCombinedCompleted(this, new GetApplicationCombinedCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void GetApplicationCombinedAsync(IXRARIXApplications_Task task, int age, bool units, string token) {
            this.GetApplicationCombinedAsync(task, age, units, token, null);
        }
        
        public void GetApplicationCombinedAsync(IXRARIXApplications_Task task, int age, bool units, string token, object userState) {
            if ((this.onBeginGetApplicationCombinedDelegate == null)) {
                this.onBeginGetApplicationCombinedDelegate = new System.ServiceModel.ClientBase<IXRARIXServiceSoap>.BeginOperationDelegate(this.OnBeginGetApplicationCombined);
            }
            if ((this.onEndGetApplicationCombinedDelegate == null)) {
                this.onEndGetApplicationCombinedDelegate = new System.ServiceModel.ClientBase<IXRARIXServiceSoap>.EndOperationDelegate(this.OnEndGetApplicationCombined);
            }
            if ((this.onGetApplicationCombinedCompletedDelegate == null)) {
                this.onGetApplicationCombinedCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetApplicationCombinedCompleted);
            }
            base.InvokeAsync(this.onBeginGetApplicationCombinedDelegate, new object[] {
                        task,
                        age,
                        units,
                        token}, this.onEndGetApplicationCombinedDelegate, this.onGetApplicationCombinedCompletedDelegate, userState);
        }
        
        public IXRARIXApplications_ECat GetECat(Criteria c) {
            return base.Channel.GetECat(c);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetECat(Criteria c, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetECat(c, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public IXRARIXApplications_ECat EndGetECat(System.IAsyncResult result) {
            return base.Channel.EndGetECat(result);
        }
        
        private System.IAsyncResult OnBeginGetECat(object[] inValues, System.AsyncCallback callback, object asyncState) {
            Criteria c = ((Criteria)(inValues[0]));
            return this.BeginGetECat(c, callback, asyncState);
        }
        
        private object[] OnEndGetECat(System.IAsyncResult result) {
            IXRARIXApplications_ECat retVal = this.EndGetECat(result);
            return new object[] {
                    retVal};
        }
        
        private void OnGetECatCompleted(object state) {
            if ((this.GetECatCompleted != null)) {
                System.ServiceModel.ClientBase<IXRARIXServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IXRARIXServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetECatCompleted(this, new GetECatCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void GetECatAsync(Criteria c) {
            this.GetECatAsync(c, null);
        }
        
        public void GetECatAsync(Criteria c, object userState) {
            if ((this.onBeginGetECatDelegate == null)) {
                this.onBeginGetECatDelegate = new System.ServiceModel.ClientBase<IXRARIXServiceSoap>.BeginOperationDelegate(this.OnBeginGetECat);
            }
            if ((this.onEndGetECatDelegate == null)) {
                this.onEndGetECatDelegate = new System.ServiceModel.ClientBase<IXRARIXServiceSoap>.EndOperationDelegate(this.OnEndGetECat);
            }
            if ((this.onGetECatCompletedDelegate == null)) {
                this.onGetECatCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetECatCompleted);
            }
            base.InvokeAsync(this.onBeginGetECatDelegate, new object[] {
                        c}, this.onEndGetECatDelegate, this.onGetECatCompletedDelegate, userState);
        }
        
        public string GetNoteText(int NoteID) {
            return base.Channel.GetNoteText(NoteID);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetNoteText(int NoteID, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetNoteText(NoteID, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndGetNoteText(System.IAsyncResult result) {
            return base.Channel.EndGetNoteText(result);
        }
        
        private System.IAsyncResult OnBeginGetNoteText(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int NoteID = ((int)(inValues[0]));
            return this.BeginGetNoteText(NoteID, callback, asyncState);
        }
        
        private object[] OnEndGetNoteText(System.IAsyncResult result) {
            string retVal = this.EndGetNoteText(result);
            return new object[] {
                    retVal};
        }
        
        private void OnGetNoteTextCompleted(object state) {
            if ((this.GetNoteTextCompleted != null)) {
                System.ServiceModel.ClientBase<IXRARIXServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IXRARIXServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetNoteTextCompleted(this, new GetNoteTextCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void GetNoteTextAsync(int NoteID) {
            this.GetNoteTextAsync(NoteID, null);
        }
        
        public void GetNoteTextAsync(int NoteID, object userState) {
            if ((this.onBeginGetNoteTextDelegate == null)) {
                this.onBeginGetNoteTextDelegate = new System.ServiceModel.ClientBase<IXRARIXServiceSoap>.BeginOperationDelegate(this.OnBeginGetNoteText);
            }
            if ((this.onEndGetNoteTextDelegate == null)) {
                this.onEndGetNoteTextDelegate = new System.ServiceModel.ClientBase<IXRARIXServiceSoap>.EndOperationDelegate(this.OnEndGetNoteText);
            }
            if ((this.onGetNoteTextCompletedDelegate == null)) {
                this.onGetNoteTextCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetNoteTextCompleted);
            }
            base.InvokeAsync(this.onBeginGetNoteTextDelegate, new object[] {
                        NoteID}, this.onEndGetNoteTextDelegate, this.onGetNoteTextCompletedDelegate, userState);
        }
        
        public string[] GetAllNoteText(int[] Notes, int selectedNoteID) {
            return base.Channel.GetAllNoteText(Notes, selectedNoteID);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetAllNoteText(int[] Notes, int selectedNoteID, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetAllNoteText(Notes, selectedNoteID, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string[] EndGetAllNoteText(System.IAsyncResult result) {
            return base.Channel.EndGetAllNoteText(result);
        }
        
        private System.IAsyncResult OnBeginGetAllNoteText(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int[] Notes = ((int[])(inValues[0]));
            int selectedNoteID = ((int)(inValues[1]));
            return this.BeginGetAllNoteText(Notes, selectedNoteID, callback, asyncState);
        }
        
        private object[] OnEndGetAllNoteText(System.IAsyncResult result) {
            string[] retVal = this.EndGetAllNoteText(result);
            return new object[] {
                    retVal};
        }
        
        private void OnGetAllNoteTextCompleted(object state) {
            if ((this.GetAllNoteTextCompleted != null)) {
                System.ServiceModel.ClientBase<IXRARIXServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IXRARIXServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetAllNoteTextCompleted(this, new GetAllNoteTextCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void GetAllNoteTextAsync(int[] Notes, int selectedNoteID) {
            this.GetAllNoteTextAsync(Notes, selectedNoteID, null);
        }
        
        public void GetAllNoteTextAsync(int[] Notes, int selectedNoteID, object userState) {
            if ((this.onBeginGetAllNoteTextDelegate == null)) {
                this.onBeginGetAllNoteTextDelegate = new System.ServiceModel.ClientBase<IXRARIXServiceSoap>.BeginOperationDelegate(this.OnBeginGetAllNoteText);
            }
            if ((this.onEndGetAllNoteTextDelegate == null)) {
                this.onEndGetAllNoteTextDelegate = new System.ServiceModel.ClientBase<IXRARIXServiceSoap>.EndOperationDelegate(this.OnEndGetAllNoteText);
            }
            if ((this.onGetAllNoteTextCompletedDelegate == null)) {
                this.onGetAllNoteTextCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetAllNoteTextCompleted);
            }
            base.InvokeAsync(this.onBeginGetAllNoteTextDelegate, new object[] {
                        Notes,
                        selectedNoteID}, this.onEndGetAllNoteTextDelegate, this.onGetAllNoteTextCompletedDelegate, userState);
        }
    }
}

#pragma warning restore 1591
