namespace IXRARIX.CloudServices.VisualPublicProdData {
    using System.Runtime.Serialization;
    using System;
    
    
    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="brandItem", Namespace="http://www.visual-3d.com/")]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(IXRARIX.CloudServices.VisualPublicProdData.brandWithWebpages))]
    public class brandItem : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string BrandNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string AcronymField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string DescriptionField;
        
        private bool isAvailableInAGI32Field;
        
        private bool isAvailableInControlsField;
        
        private bool isAvailableInVisualField;
        
        private bool isAvailableInWebToolsField;
        
        private ProductTypes ProductTypeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string LogoURLField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string WebSiteField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string PhotometryZipField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string BIMZipField;
        
        private int LocaleIDField;
        
        private System.DateTime CreatedDateTimeField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false)]
        public string BrandName {
            get {
                return this.BrandNameField;
            }
            set {
                if ((object.ReferenceEquals(this.BrandNameField, value) != true)) {
                    this.BrandNameField = value;
                    this.RaisePropertyChanged("BrandName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public string Acronym {
            get {
                return this.AcronymField;
            }
            set {
                if ((object.ReferenceEquals(this.AcronymField, value) != true)) {
                    this.AcronymField = value;
                    this.RaisePropertyChanged("Acronym");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=2)]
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
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=3)]
        public bool isAvailableInAGI32 {
            get {
                return this.isAvailableInAGI32Field;
            }
            set {
                if ((this.isAvailableInAGI32Field.Equals(value) != true)) {
                    this.isAvailableInAGI32Field = value;
                    this.RaisePropertyChanged("isAvailableInAGI32");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=4)]
        public bool isAvailableInControls {
            get {
                return this.isAvailableInControlsField;
            }
            set {
                if ((this.isAvailableInControlsField.Equals(value) != true)) {
                    this.isAvailableInControlsField = value;
                    this.RaisePropertyChanged("isAvailableInControls");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=5)]
        public bool isAvailableInVisual {
            get {
                return this.isAvailableInVisualField;
            }
            set {
                if ((this.isAvailableInVisualField.Equals(value) != true)) {
                    this.isAvailableInVisualField = value;
                    this.RaisePropertyChanged("isAvailableInVisual");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=6)]
        public bool isAvailableInWebTools {
            get {
                return this.isAvailableInWebToolsField;
            }
            set {
                if ((this.isAvailableInWebToolsField.Equals(value) != true)) {
                    this.isAvailableInWebToolsField = value;
                    this.RaisePropertyChanged("isAvailableInWebTools");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=7)]
        public ProductTypes ProductType {
            get {
                return this.ProductTypeField;
            }
            set {
                if ((this.ProductTypeField.Equals(value) != true)) {
                    this.ProductTypeField = value;
                    this.RaisePropertyChanged("ProductType");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=8)]
        public string LogoURL {
            get {
                return this.LogoURLField;
            }
            set {
                if ((object.ReferenceEquals(this.LogoURLField, value) != true)) {
                    this.LogoURLField = value;
                    this.RaisePropertyChanged("LogoURL");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=9)]
        public string WebSite {
            get {
                return this.WebSiteField;
            }
            set {
                if ((object.ReferenceEquals(this.WebSiteField, value) != true)) {
                    this.WebSiteField = value;
                    this.RaisePropertyChanged("WebSite");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=10)]
        public string PhotometryZip {
            get {
                return this.PhotometryZipField;
            }
            set {
                if ((object.ReferenceEquals(this.PhotometryZipField, value) != true)) {
                    this.PhotometryZipField = value;
                    this.RaisePropertyChanged("PhotometryZip");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=11)]
        public string BIMZip {
            get {
                return this.BIMZipField;
            }
            set {
                if ((object.ReferenceEquals(this.BIMZipField, value) != true)) {
                    this.BIMZipField = value;
                    this.RaisePropertyChanged("BIMZip");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=12)]
        public int LocaleID {
            get {
                return this.LocaleIDField;
            }
            set {
                if ((this.LocaleIDField.Equals(value) != true)) {
                    this.LocaleIDField = value;
                    this.RaisePropertyChanged("LocaleID");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=13)]
        public System.DateTime CreatedDateTime {
            get {
                return this.CreatedDateTimeField;
            }
            set {
                if ((this.CreatedDateTimeField.Equals(value) != true)) {
                    this.CreatedDateTimeField = value;
                    this.RaisePropertyChanged("CreatedDateTime");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="brandWithWebpages", Namespace="http://www.visual-3d.com/")]
    public class brandWithWebpages : IXRARIX.CloudServices.VisualPublicProdData.brandItem {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ArrayOfProductGroup ProductGroupsField;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false)]
        public ArrayOfProductGroup ProductGroups {
            get {
                return this.ProductGroupsField;
            }
            set {
                if ((object.ReferenceEquals(this.ProductGroupsField, value) != true)) {
                    this.ProductGroupsField = value;
                    this.RaisePropertyChanged("ProductGroups");
                }
            }
        }
    }
    
    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="productGroup", Namespace="http://www.visual-3d.com/")]
    public class productGroup : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string GroupNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ArrayOfProductType ProductTypesField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false)]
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
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false)]
        public ArrayOfProductType ProductTypes {
            get {
                return this.ProductTypesField;
            }
            set {
                if ((object.ReferenceEquals(this.ProductTypesField, value) != true)) {
                    this.ProductTypesField = value;
                    this.RaisePropertyChanged("ProductTypes");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="productType", Namespace="http://www.visual-3d.com/")]
    public class productType : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ProductTypeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string PhotometryZipField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string BIMZipField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ArrayOfWebPageItem WebpageListField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false)]
        public string ProductType {
            get {
                return this.ProductTypeField;
            }
            set {
                if ((object.ReferenceEquals(this.ProductTypeField, value) != true)) {
                    this.ProductTypeField = value;
                    this.RaisePropertyChanged("ProductType");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public string PhotometryZip {
            get {
                return this.PhotometryZipField;
            }
            set {
                if ((object.ReferenceEquals(this.PhotometryZipField, value) != true)) {
                    this.PhotometryZipField = value;
                    this.RaisePropertyChanged("PhotometryZip");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=2)]
        public string BIMZip {
            get {
                return this.BIMZipField;
            }
            set {
                if ((object.ReferenceEquals(this.BIMZipField, value) != true)) {
                    this.BIMZipField = value;
                    this.RaisePropertyChanged("BIMZip");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=3)]
        public ArrayOfWebPageItem WebpageList {
            get {
                return this.WebpageListField;
            }
            set {
                if ((object.ReferenceEquals(this.WebpageListField, value) != true)) {
                    this.WebpageListField = value;
                    this.RaisePropertyChanged("WebpageList");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
