namespace IXRARIX.CloudServices.VisualPublicProdData {
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [global::System.SerializableAttribute()]
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.Runtime.Serialization.DataContractAttribute(Name="documentItem", Namespace="http://tempuri.org/")]
    public class documentItem : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
        
        [global::System.NonSerializedAttribute()]
        private global::System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        private int DocIDField;
        
        private int SeriesIDField;
        
        private docTypes DocTypeField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string CatalogField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private ArrayOfOptionValue OptionValuesField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string FilenameField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string DescriptionField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ExtensionWithPeriodField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string URLField;

        [global::System.Runtime.Serialization.DataMemberAttribute(IsRequired=true)]
        public int DocID {
            get {
                return this.DocIDField;
            }
            set {
                if ((this.DocIDField.Equals(value) != true)) {
                    this.DocIDField = value;
                    this.RaisePropertyChanged("DocID");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(IsRequired=true)]
        public int SeriesID {
            get {
                return this.SeriesIDField;
            }
            set {
                if ((this.SeriesIDField.Equals(value) != true)) {
                    this.SeriesIDField = value;
                    this.RaisePropertyChanged("SeriesID");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=2)]
        public docTypes DocType {
            get {
                return this.DocTypeField;
            }
            set {
                if ((this.DocTypeField.Equals(value) != true)) {
                    this.DocTypeField = value;
                    this.RaisePropertyChanged("DocType");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=3)]
        public string Catalog {
            get {
                return this.CatalogField;
            }
            set {
                if ((object.ReferenceEquals(this.CatalogField, value) != true)) {
                    this.CatalogField = value;
                    this.RaisePropertyChanged("Catalog");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=4)]
        public ArrayOfOptionValue OptionValues {
            get {
                return this.OptionValuesField;
            }
            set {
                if ((object.ReferenceEquals(this.OptionValuesField, value) != true)) {
                    this.OptionValuesField = value;
                    this.RaisePropertyChanged("OptionValues");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=5)]
        public string Filename {
            get {
                return this.FilenameField;
            }
            set {
                if ((object.ReferenceEquals(this.FilenameField, value) != true)) {
                    this.FilenameField = value;
                    this.RaisePropertyChanged("Filename");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=6)]
        public string Description {
            get {
                return this.DescriptionField;
            }
            set {
                if ((object.ReferenceEquals(this.DescriptionField, value) != true)) {
                    this.DescriptionField = value;
                    this.RaisePropertyChanged("Description");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=7)]
        public string ExtensionWithPeriod {
            get {
                return this.ExtensionWithPeriodField;
            }
            set {
                if ((object.ReferenceEquals(this.ExtensionWithPeriodField, value) != true)) {
                    this.ExtensionWithPeriodField = value;
                    this.RaisePropertyChanged("ExtensionWithPeriod");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=8)]
        public string URL {
            get {
                return this.URLField;
            }
            set {
                if ((object.ReferenceEquals(this.URLField, value) != true)) {
                    this.URLField = value;
                    this.RaisePropertyChanged("URL");
                }
            }
        }
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public global::System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            global::System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [global::System.SerializableAttribute()]
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.Runtime.Serialization.CollectionDataContractAttribute(Name="ArrayOfOptionValue", Namespace="http://tempuri.org/", ItemName="optionValue")]
    public class ArrayOfOptionValue : global::System.Collections.Generic.List<optionValue> {
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [global::System.SerializableAttribute()]
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.Runtime.Serialization.DataContractAttribute(Name="optionValue", Namespace="http://tempuri.org/")]
    public class optionValue : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
        
        [global::System.NonSerializedAttribute()]
        private global::System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        private int IDField;
        
        private int DocIDField;
        
        private int SortOrderField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ValueField;

        [global::System.Runtime.Serialization.DataMemberAttribute(IsRequired=true)]
        public int ID {
            get {
                return this.IDField;
            }
            set {
                if ((this.IDField.Equals(value) != true)) {
                    this.IDField = value;
                    this.RaisePropertyChanged("ID");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=1)]
        public int DocID {
            get {
                return this.DocIDField;
            }
            set {
                if ((this.DocIDField.Equals(value) != true)) {
                    this.DocIDField = value;
                    this.RaisePropertyChanged("DocID");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=2)]
        public int SortOrder {
            get {
                return this.SortOrderField;
            }
            set {
                if ((this.SortOrderField.Equals(value) != true)) {
                    this.SortOrderField = value;
                    this.RaisePropertyChanged("SortOrder");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=3)]
        public string Value {
            get {
                return this.ValueField;
            }
            set {
                if ((object.ReferenceEquals(this.ValueField, value) != true)) {
                    this.ValueField = value;
                    this.RaisePropertyChanged("Value");
                }
            }
        }
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public global::System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            global::System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [global::System.SerializableAttribute()]
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.Runtime.Serialization.CollectionDataContractAttribute(Name="ArrayOfOptionValueGroup", Namespace="http://tempuri.org/", ItemName="optionValueGroup")]
    public class ArrayOfOptionValueGroup : global::System.Collections.Generic.List<optionValueGroup> {
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [global::System.SerializableAttribute()]
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.Runtime.Serialization.DataContractAttribute(Name="optionValueGroup", Namespace="http://tempuri.org/")]
    public class optionValueGroup : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
        
        [global::System.NonSerializedAttribute()]
        private global::System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        private int IDField;
        
        private int SortOrderField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string GroupNameField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string GroupShortNameField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string DefaultValueField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string DescriptionField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private ArrayOfOptionValue ValuesField;

        [global::System.Runtime.Serialization.DataMemberAttribute(IsRequired=true)]
        public int ID {
            get {
                return this.IDField;
            }
            set {
                if ((this.IDField.Equals(value) != true)) {
                    this.IDField = value;
                    this.RaisePropertyChanged("ID");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(IsRequired=true)]
        public int SortOrder {
            get {
                return this.SortOrderField;
            }
            set {
                if ((this.SortOrderField.Equals(value) != true)) {
                    this.SortOrderField = value;
                    this.RaisePropertyChanged("SortOrder");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=2)]
        public string GroupName {
            get {
                return this.GroupNameField;
            }
            set {
                if ((object.ReferenceEquals(this.GroupNameField, value) != true)) {
                    this.GroupNameField = value;
                    this.RaisePropertyChanged("GroupName");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=3)]
        public string GroupShortName {
            get {
                return this.GroupShortNameField;
            }
            set {
                if ((object.ReferenceEquals(this.GroupShortNameField, value) != true)) {
                    this.GroupShortNameField = value;
                    this.RaisePropertyChanged("GroupShortName");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=4)]
        public string DefaultValue {
            get {
                return this.DefaultValueField;
            }
            set {
                if ((object.ReferenceEquals(this.DefaultValueField, value) != true)) {
                    this.DefaultValueField = value;
                    this.RaisePropertyChanged("DefaultValue");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=5)]
        public string Description {
            get {
                return this.DescriptionField;
            }
            set {
                if ((object.ReferenceEquals(this.DescriptionField, value) != true)) {
                    this.DescriptionField = value;
                    this.RaisePropertyChanged("Description");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=6)]
        public ArrayOfOptionValue Values {
            get {
                return this.ValuesField;
            }
            set {
                if ((object.ReferenceEquals(this.ValuesField, value) != true)) {
                    this.ValuesField = value;
                    this.RaisePropertyChanged("Values");
                }
            }
        }
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public global::System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            global::System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [global::System.SerializableAttribute()]
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.Runtime.Serialization.CollectionDataContractAttribute(Name="ArrayOfPhotometryListItem", Namespace="http://tempuri.org/", ItemName="photometryListItem")]
    public class ArrayOfPhotometryListItem : global::System.Collections.Generic.List<photometryListItem> {
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [global::System.SerializableAttribute()]
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.Runtime.Serialization.DataContractAttribute(Name="photometryListItem", Namespace="http://tempuri.org/")]
    public class photometryListItem : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
        
        [global::System.NonSerializedAttribute()]
        private global::System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        private int PhotometryIDField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string BrandAcronymField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string CatalogField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string DescriptionField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string CategoryField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string LampField;
        
        private double LampLumensField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string DistributionField;
        
        private System.DateTime ModifiedField;
        
        private int WebpageIDField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string WebpageField;

        [global::System.Runtime.Serialization.DataMemberAttribute(IsRequired=true)]
        public int PhotometryID {
            get {
                return this.PhotometryIDField;
            }
            set {
                if ((this.PhotometryIDField.Equals(value) != true)) {
                    this.PhotometryIDField = value;
                    this.RaisePropertyChanged("PhotometryID");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public string BrandAcronym {
            get {
                return this.BrandAcronymField;
            }
            set {
                if ((object.ReferenceEquals(this.BrandAcronymField, value) != true)) {
                    this.BrandAcronymField = value;
                    this.RaisePropertyChanged("BrandAcronym");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=2)]
        public string Catalog {
            get {
                return this.CatalogField;
            }
            set {
                if ((object.ReferenceEquals(this.CatalogField, value) != true)) {
                    this.CatalogField = value;
                    this.RaisePropertyChanged("Catalog");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=3)]
        public string Description {
            get {
                return this.DescriptionField;
            }
            set {
                if ((object.ReferenceEquals(this.DescriptionField, value) != true)) {
                    this.DescriptionField = value;
                    this.RaisePropertyChanged("Description");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=4)]
        public string Category {
            get {
                return this.CategoryField;
            }
            set {
                if ((object.ReferenceEquals(this.CategoryField, value) != true)) {
                    this.CategoryField = value;
                    this.RaisePropertyChanged("Category");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=5)]
        public string Lamp {
            get {
                return this.LampField;
            }
            set {
                if ((object.ReferenceEquals(this.LampField, value) != true)) {
                    this.LampField = value;
                    this.RaisePropertyChanged("Lamp");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=6)]
        public double LampLumens {
            get {
                return this.LampLumensField;
            }
            set {
                if ((this.LampLumensField.Equals(value) != true)) {
                    this.LampLumensField = value;
                    this.RaisePropertyChanged("LampLumens");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=7)]
        public string Distribution {
            get {
                return this.DistributionField;
            }
            set {
                if ((object.ReferenceEquals(this.DistributionField, value) != true)) {
                    this.DistributionField = value;
                    this.RaisePropertyChanged("Distribution");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=8)]
        public System.DateTime Modified {
            get {
                return this.ModifiedField;
            }
            set {
                if ((this.ModifiedField.Equals(value) != true)) {
                    this.ModifiedField = value;
                    this.RaisePropertyChanged("Modified");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=9)]
        public int WebpageID {
            get {
                return this.WebpageIDField;
            }
            set {
                if ((this.WebpageIDField.Equals(value) != true)) {
                    this.WebpageIDField = value;
                    this.RaisePropertyChanged("WebpageID");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=10)]
        public string Webpage {
            get {
                return this.WebpageField;
            }
            set {
                if ((object.ReferenceEquals(this.WebpageField, value) != true)) {
                    this.WebpageField = value;
                    this.RaisePropertyChanged("Webpage");
                }
            }
        }

        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=11)]
        public string WebSiteURL { get; set; }
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public global::System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            global::System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [global::System.SerializableAttribute()]
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.Runtime.Serialization.DataContractAttribute(Name="photometryFile", Namespace="http://tempuri.org/")]
    public class photometryFile : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
        
        [global::System.NonSerializedAttribute()]
        private global::System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        private int PhotometryIDField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string PhotometryGUIDField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string CatalogField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string DescriptionField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string LampField;
        
        private double LampLumensField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string DistributionField;
        
        private System.DateTime ModifiedField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private byte[] FileBlobField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private ArrayOfDocumentListItem DocumentsField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string BrandAcronymField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string BrandField;
        
        private int WebpageIDField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string WebpageField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ImageURLField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string WebsiteURLField;
        
        private int ReportTemplateIDField;
        
        private int SphereTestIDField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string AperatureField;
        
        private int CCTField;
        
        private int CRIField;
        
        private bool IsValidField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ValidationStringField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string StatusField;

        [global::System.Runtime.Serialization.DataMemberAttribute(IsRequired=true)]
        public int PhotometryID {
            get {
                return this.PhotometryIDField;
            }
            set {
                if ((this.PhotometryIDField.Equals(value) != true)) {
                    this.PhotometryIDField = value;
                    this.RaisePropertyChanged("PhotometryID");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public string PhotometryGUID {
            get {
                return this.PhotometryGUIDField;
            }
            set {
                if ((object.ReferenceEquals(this.PhotometryGUIDField, value) != true)) {
                    this.PhotometryGUIDField = value;
                    this.RaisePropertyChanged("PhotometryGUID");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=2)]
        public string Catalog {
            get {
                return this.CatalogField;
            }
            set {
                if ((object.ReferenceEquals(this.CatalogField, value) != true)) {
                    this.CatalogField = value;
                    this.RaisePropertyChanged("Catalog");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=3)]
        public string Description {
            get {
                return this.DescriptionField;
            }
            set {
                if ((object.ReferenceEquals(this.DescriptionField, value) != true)) {
                    this.DescriptionField = value;
                    this.RaisePropertyChanged("Description");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=4)]
        public string Lamp {
            get {
                return this.LampField;
            }
            set {
                if ((object.ReferenceEquals(this.LampField, value) != true)) {
                    this.LampField = value;
                    this.RaisePropertyChanged("Lamp");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=5)]
        public double LampLumens {
            get {
                return this.LampLumensField;
            }
            set {
                if ((this.LampLumensField.Equals(value) != true)) {
                    this.LampLumensField = value;
                    this.RaisePropertyChanged("LampLumens");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=6)]
        public string Distribution {
            get {
                return this.DistributionField;
            }
            set {
                if ((object.ReferenceEquals(this.DistributionField, value) != true)) {
                    this.DistributionField = value;
                    this.RaisePropertyChanged("Distribution");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=7)]
        public System.DateTime Modified {
            get {
                return this.ModifiedField;
            }
            set {
                if ((this.ModifiedField.Equals(value) != true)) {
                    this.ModifiedField = value;
                    this.RaisePropertyChanged("Modified");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=8)]
        public byte[] FileBlob {
            get {
                return this.FileBlobField;
            }
            set {
                if ((object.ReferenceEquals(this.FileBlobField, value) != true)) {
                    this.FileBlobField = value;
                    this.RaisePropertyChanged("FileBlob");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=9)]
        public ArrayOfDocumentListItem Documents {
            get {
                return this.DocumentsField;
            }
            set {
                if ((object.ReferenceEquals(this.DocumentsField, value) != true)) {
                    this.DocumentsField = value;
                    this.RaisePropertyChanged("Documents");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=10)]
        public string BrandAcronym {
            get {
                return this.BrandAcronymField;
            }
            set {
                if ((object.ReferenceEquals(this.BrandAcronymField, value) != true)) {
                    this.BrandAcronymField = value;
                    this.RaisePropertyChanged("BrandAcronym");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=11)]
        public string Brand {
            get {
                return this.BrandField;
            }
            set {
                if ((object.ReferenceEquals(this.BrandField, value) != true)) {
                    this.BrandField = value;
                    this.RaisePropertyChanged("Brand");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=12)]
        public int WebpageID {
            get {
                return this.WebpageIDField;
            }
            set {
                if ((this.WebpageIDField.Equals(value) != true)) {
                    this.WebpageIDField = value;
                    this.RaisePropertyChanged("WebpageID");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=13)]
        public string Webpage {
            get {
                return this.WebpageField;
            }
            set {
                if ((object.ReferenceEquals(this.WebpageField, value) != true)) {
                    this.WebpageField = value;
                    this.RaisePropertyChanged("Webpage");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=14)]
        public string ImageURL {
            get {
                return this.ImageURLField;
            }
            set {
                if ((object.ReferenceEquals(this.ImageURLField, value) != true)) {
                    this.ImageURLField = value;
                    this.RaisePropertyChanged("ImageURL");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=15)]
        public string WebsiteURL {
            get {
                return this.WebsiteURLField;
            }
            set {
                if ((object.ReferenceEquals(this.WebsiteURLField, value) != true)) {
                    this.WebsiteURLField = value;
                    this.RaisePropertyChanged("WebsiteURL");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=16)]
        public int ReportTemplateID {
            get {
                return this.ReportTemplateIDField;
            }
            set {
                if ((this.ReportTemplateIDField.Equals(value) != true)) {
                    this.ReportTemplateIDField = value;
                    this.RaisePropertyChanged("ReportTemplateID");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=17)]
        public int SphereTestID {
            get {
                return this.SphereTestIDField;
            }
            set {
                if ((this.SphereTestIDField.Equals(value) != true)) {
                    this.SphereTestIDField = value;
                    this.RaisePropertyChanged("SphereTestID");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=18)]
        public string Aperature {
            get {
                return this.AperatureField;
            }
            set {
                if ((object.ReferenceEquals(this.AperatureField, value) != true)) {
                    this.AperatureField = value;
                    this.RaisePropertyChanged("Aperature");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=19)]
        public int CCT {
            get {
                return this.CCTField;
            }
            set {
                if ((this.CCTField.Equals(value) != true)) {
                    this.CCTField = value;
                    this.RaisePropertyChanged("CCT");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=20)]
        public int CRI {
            get {
                return this.CRIField;
            }
            set {
                if ((this.CRIField.Equals(value) != true)) {
                    this.CRIField = value;
                    this.RaisePropertyChanged("CRI");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=21)]
        public bool IsValid {
            get {
                return this.IsValidField;
            }
            set {
                if ((this.IsValidField.Equals(value) != true)) {
                    this.IsValidField = value;
                    this.RaisePropertyChanged("IsValid");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=22)]
        public string ValidationString {
            get {
                return this.ValidationStringField;
            }
            set {
                if ((object.ReferenceEquals(this.ValidationStringField, value) != true)) {
                    this.ValidationStringField = value;
                    this.RaisePropertyChanged("ValidationString");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=23)]
        public string Status {
            get {
                return this.StatusField;
            }
            set {
                if ((object.ReferenceEquals(this.StatusField, value) != true)) {
                    this.StatusField = value;
                    this.RaisePropertyChanged("Status");
                }
            }
        }

        /// <summary>Id of the product's CAD model document (022's HTML preview reads it).</summary>
        [global::System.Runtime.Serialization.DataMemberAttribute(Order=24)]
        public int CADModelID { get; set; }
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public global::System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            global::System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [global::System.SerializableAttribute()]
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.Runtime.Serialization.CollectionDataContractAttribute(Name="ArrayOfDocumentListItem", Namespace="http://tempuri.org/", ItemName="documentListItem")]
    public class ArrayOfDocumentListItem : global::System.Collections.Generic.List<documentListItem> {
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [global::System.SerializableAttribute()]
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.Runtime.Serialization.DataContractAttribute(Name="documentListItem", Namespace="http://tempuri.org/")]
    public class documentListItem : object, global::System.Runtime.Serialization.IExtensibleDataObject, global::System.ComponentModel.INotifyPropertyChanged {
        
        [global::System.NonSerializedAttribute()]
        private global::System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        private int DocIDField;
        
        private docTypes DocTypeField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string NameField;
        
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private string URLField;

        [global::System.Runtime.Serialization.DataMemberAttribute(IsRequired=true)]
        public int DocID {
            get {
                return this.DocIDField;
            }
            set {
                if ((this.DocIDField.Equals(value) != true)) {
                    this.DocIDField = value;
                    this.RaisePropertyChanged("DocID");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(IsRequired=true)]
        public docTypes DocType {
            get {
                return this.DocTypeField;
            }
            set {
                if ((this.DocTypeField.Equals(value) != true)) {
                    this.DocTypeField = value;
                    this.RaisePropertyChanged("DocType");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false)]
        public string Name {
            get {
                return this.NameField;
            }
            set {
                if ((object.ReferenceEquals(this.NameField, value) != true)) {
                    this.NameField = value;
                    this.RaisePropertyChanged("Name");
                }
            }
        }
        
        [global::System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false)]
        public string URL {
            get {
                return this.URLField;
            }
            set {
                if ((object.ReferenceEquals(this.URLField, value) != true)) {
                    this.URLField = value;
                    this.RaisePropertyChanged("URL");
                }
            }
        }
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public global::System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            global::System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public class GetBrandsRequest {
        
        [global::System.ServiceModel.MessageBodyMemberAttribute(Name="GetBrands", Namespace="http://tempuri.org/", Order=0)]
        public IXRARIX.CloudServices.VisualPublicProdData.GetBrandsRequestBody Body;
        
        public GetBrandsRequest() {
        }
        
        public GetBrandsRequest(IXRARIX.CloudServices.VisualPublicProdData.GetBrandsRequestBody Body) {
            this.Body = Body;
        }
    }
}
