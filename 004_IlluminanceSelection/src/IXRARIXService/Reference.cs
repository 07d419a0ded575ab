namespace IlluminanceSelection.IXRARIXService {
    using System;
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System.ComponentModel;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public partial class IXRARIXApplications_Task : object, System.ComponentModel.INotifyPropertyChanged {
        
        private int idField;
        
        private string nameField;
        
        private System.Nullable<int> parentField;
        
        private System.Nullable<int> taskLinkIDField;
        
        private System.Nullable<int> applicationIDField;
        
        private System.Nullable<int> noteIDField;
        
        private System.Nullable<int> spreadSheetIDField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public int ID {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
                this.RaisePropertyChanged("ID");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public string Name {
            get {
                return this.nameField;
            }
            set {
                this.nameField = value;
                this.RaisePropertyChanged("Name");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=2)]
        public System.Nullable<int> Parent {
            get {
                return this.parentField;
            }
            set {
                this.parentField = value;
                this.RaisePropertyChanged("Parent");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=3)]
        public System.Nullable<int> TaskLinkID {
            get {
                return this.taskLinkIDField;
            }
            set {
                this.taskLinkIDField = value;
                this.RaisePropertyChanged("TaskLinkID");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=4)]
        public System.Nullable<int> ApplicationID {
            get {
                return this.applicationIDField;
            }
            set {
                this.applicationIDField = value;
                this.RaisePropertyChanged("ApplicationID");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=5)]
        public System.Nullable<int> NoteID {
            get {
                return this.noteIDField;
            }
            set {
                this.noteIDField = value;
                this.RaisePropertyChanged("NoteID");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=6)]
        public System.Nullable<int> SpreadSheetID {
            get {
                return this.spreadSheetIDField;
            }
            set {
                this.spreadSheetIDField = value;
                this.RaisePropertyChanged("SpreadSheetID");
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
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public partial class IXRARIXApplications_ECat : object, System.ComponentModel.INotifyPropertyChanged {
        
        private int idField;
        
        private string symbolField;
        
        private System.Nullable<double> ageLess25Field;
        
        private System.Nullable<double> age25to65Field;
        
        private System.Nullable<double> ageGreater65Field;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public int ID {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
                this.RaisePropertyChanged("ID");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public string Symbol {
            get {
                return this.symbolField;
            }
            set {
                this.symbolField = value;
                this.RaisePropertyChanged("Symbol");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=2)]
        public System.Nullable<double> AgeLess25 {
            get {
                return this.ageLess25Field;
            }
            set {
                this.ageLess25Field = value;
                this.RaisePropertyChanged("AgeLess25");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=3)]
        public System.Nullable<double> Age25to65 {
            get {
                return this.age25to65Field;
            }
            set {
                this.age25to65Field = value;
                this.RaisePropertyChanged("Age25to65");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=4)]
        public System.Nullable<double> AgeGreater65 {
            get {
                return this.ageGreater65Field;
            }
            set {
                this.ageGreater65Field = value;
                this.RaisePropertyChanged("AgeGreater65");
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
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public partial class Criteria : object, System.ComponentModel.INotifyPropertyChanged {
        
        private string labelField;
        
        private string valueLetterField;
        
        private int valueIDField;
        
        private string valueField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public string Label {
            get {
                return this.labelField;
            }
            set {
                this.labelField = value;
                this.RaisePropertyChanged("Label");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public string ValueLetter {
            get {
                return this.valueLetterField;
            }
            set {
                this.valueLetterField = value;
                this.RaisePropertyChanged("ValueLetter");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public int ValueID {
            get {
                return this.valueIDField;
            }
            set {
                this.valueIDField = value;
                this.RaisePropertyChanged("ValueID");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public string Value {
            get {
                return this.valueField;
            }
            set {
                this.valueField = value;
                this.RaisePropertyChanged("Value");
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
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public partial class CombinedApplication : object, System.ComponentModel.INotifyPropertyChanged {
        
        private IXRARIXApplications_App appField;
        
        private string[] notesField;
        
        private Criteria[] horizontalField;
        
        private Criteria[] verticalField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public IXRARIXApplications_App App {
            get {
                return this.appField;
            }
            set {
                this.appField = value;
                this.RaisePropertyChanged("App");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayAttribute(Order=1)]
        public string[] Notes {
            get {
                return this.notesField;
            }
            set {
                this.notesField = value;
                this.RaisePropertyChanged("Notes");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayAttribute(Order=2)]
        public Criteria[] Horizontal {
            get {
                return this.horizontalField;
            }
            set {
                this.horizontalField = value;
                this.RaisePropertyChanged("Horizontal");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayAttribute(Order=3)]
        public Criteria[] Vertical {
            get {
                return this.verticalField;
            }
            set {
                this.verticalField = value;
                this.RaisePropertyChanged("Vertical");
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
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public partial class IXRARIXApplications_App : object, System.ComponentModel.INotifyPropertyChanged {
        
        private int idField;
        
        private System.Nullable<int> taskIDField;
        
        private System.Nullable<int> daylightingField;
        
        private System.Nullable<int> veilingField;
        
        private System.Nullable<int> task_RoomField;
        
        private string ev_ValueField;
        
        private string ev_UnitsField;
        
        private System.Nullable<int> ev_NoteIDField;
        
        private string ev_GaugeField;
        
        private string ev_LocationField;
        
        private System.Nullable<double> ev_MaxAveField;
        
        private System.Nullable<double> ev_AvgMinField;
        
        private System.Nullable<int> ev_AvgMinNoteIDField;
        
        private System.Nullable<double> ev_MaxMinField;
        
        private System.Nullable<int> ev_MaxMinNoteIDField;
        
        private System.Nullable<double> cvMaxField;
        
        private string eh_ValueField;
        
        private string eh_UnitsField;
        
        private System.Nullable<int> eh_NoteIDField;
        
        private string eh_GaugeField;
        
        private string eh_LocationField;
        
        private System.Nullable<double> eh_MaxAveField;
        
        private System.Nullable<double> eh_AvgMinField;
        
        private System.Nullable<int> eh_AvgMinNoteIDField;
        
        private System.Nullable<double> eh_MaxMinField;
        
        private System.Nullable<int> eh_MaxMinNoteIDField;
        
        private System.Nullable<int> noteID1Field;
        
        private System.Nullable<int> noteID2Field;
        
        private System.Nullable<int> noteID3Field;
        
        private System.Nullable<int> noteID4Field;
        
        private System.Nullable<int> noteID5Field;
        
        private System.Nullable<int> noteID6Field;
        
        private System.Nullable<int> noteID7Field;
        
        private System.Nullable<int> noteID8Field;
        
        private System.Nullable<int> noteID9Field;
        
        private System.Nullable<int> noteID10Field;
        
        private System.Nullable<int> noteID11Field;
        
        private System.Nullable<int> noteID12Field;
        
        private System.Nullable<int> noteID_ClassNoteField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public int ID {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
                this.RaisePropertyChanged("ID");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=1)]
        public System.Nullable<int> TaskID {
            get {
                return this.taskIDField;
            }
            set {
                this.taskIDField = value;
                this.RaisePropertyChanged("TaskID");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=2)]
        public System.Nullable<int> Daylighting {
            get {
                return this.daylightingField;
            }
            set {
                this.daylightingField = value;
                this.RaisePropertyChanged("Daylighting");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=3)]
        public System.Nullable<int> Veiling {
            get {
                return this.veilingField;
            }
            set {
                this.veilingField = value;
                this.RaisePropertyChanged("Veiling");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=4)]
        public System.Nullable<int> Task_Room {
            get {
                return this.task_RoomField;
            }
            set {
                this.task_RoomField = value;
                this.RaisePropertyChanged("Task_Room");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=5)]
        public string Ev_Value {
            get {
                return this.ev_ValueField;
            }
            set {
                this.ev_ValueField = value;
                this.RaisePropertyChanged("Ev_Value");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=6)]
        public string Ev_Units {
            get {
                return this.ev_UnitsField;
            }
            set {
                this.ev_UnitsField = value;
                this.RaisePropertyChanged("Ev_Units");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=7)]
        public System.Nullable<int> Ev_NoteID {
            get {
                return this.ev_NoteIDField;
            }
            set {
                this.ev_NoteIDField = value;
                this.RaisePropertyChanged("Ev_NoteID");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=8)]
        public string Ev_Gauge {
            get {
                return this.ev_GaugeField;
            }
            set {
                this.ev_GaugeField = value;
                this.RaisePropertyChanged("Ev_Gauge");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=9)]
        public string Ev_Location {
            get {
                return this.ev_LocationField;
            }
            set {
                this.ev_LocationField = value;
                this.RaisePropertyChanged("Ev_Location");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=10)]
        public System.Nullable<double> Ev_MaxAve {
            get {
                return this.ev_MaxAveField;
            }
            set {
                this.ev_MaxAveField = value;
                this.RaisePropertyChanged("Ev_MaxAve");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=11)]
        public System.Nullable<double> Ev_AvgMin {
            get {
                return this.ev_AvgMinField;
            }
            set {
                this.ev_AvgMinField = value;
                this.RaisePropertyChanged("Ev_AvgMin");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=12)]
        public System.Nullable<int> Ev_AvgMinNoteID {
            get {
                return this.ev_AvgMinNoteIDField;
            }
            set {
                this.ev_AvgMinNoteIDField = value;
                this.RaisePropertyChanged("Ev_AvgMinNoteID");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=13)]
        public System.Nullable<double> Ev_MaxMin {
            get {
                return this.ev_MaxMinField;
            }
            set {
                this.ev_MaxMinField = value;
                this.RaisePropertyChanged("Ev_MaxMin");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=14)]
        public System.Nullable<int> Ev_MaxMinNoteID {
            get {
                return this.ev_MaxMinNoteIDField;
            }
            set {
                this.ev_MaxMinNoteIDField = value;
                this.RaisePropertyChanged("Ev_MaxMinNoteID");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=15)]
        public System.Nullable<double> CvMax {
            get {
                return this.cvMaxField;
            }
            set {
                this.cvMaxField = value;
                this.RaisePropertyChanged("CvMax");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=16)]
        public string Eh_Value {
            get {
                return this.eh_ValueField;
            }
            set {
                this.eh_ValueField = value;
                this.RaisePropertyChanged("Eh_Value");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=17)]
        public string Eh_Units {
            get {
                return this.eh_UnitsField;
            }
            set {
                this.eh_UnitsField = value;
                this.RaisePropertyChanged("Eh_Units");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=18)]
        public System.Nullable<int> Eh_NoteID {
            get {
                return this.eh_NoteIDField;
            }
            set {
                this.eh_NoteIDField = value;
                this.RaisePropertyChanged("Eh_NoteID");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=19)]
        public string Eh_Gauge {
            get {
                return this.eh_GaugeField;
            }
            set {
                this.eh_GaugeField = value;
                this.RaisePropertyChanged("Eh_Gauge");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=20)]
        public string Eh_Location {
            get {
                return this.eh_LocationField;
            }
            set {
                this.eh_LocationField = value;
                this.RaisePropertyChanged("Eh_Location");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=21)]
        public System.Nullable<double> Eh_MaxAve {
            get {
                return this.eh_MaxAveField;
            }
            set {
                this.eh_MaxAveField = value;
                this.RaisePropertyChanged("Eh_MaxAve");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=22)]
        public System.Nullable<double> Eh_AvgMin {
            get {
                return this.eh_AvgMinField;
            }
            set {
                this.eh_AvgMinField = value;
                this.RaisePropertyChanged("Eh_AvgMin");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=23)]
        public System.Nullable<int> Eh_AvgMinNoteID {
            get {
                return this.eh_AvgMinNoteIDField;
            }
            set {
                this.eh_AvgMinNoteIDField = value;
                this.RaisePropertyChanged("Eh_AvgMinNoteID");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=24)]
        public System.Nullable<double> Eh_MaxMin {
            get {
                return this.eh_MaxMinField;
            }
            set {
                this.eh_MaxMinField = value;
                this.RaisePropertyChanged("Eh_MaxMin");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=25)]
        public System.Nullable<int> Eh_MaxMinNoteID {
            get {
                return this.eh_MaxMinNoteIDField;
            }
            set {
                this.eh_MaxMinNoteIDField = value;
                this.RaisePropertyChanged("Eh_MaxMinNoteID");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=26)]
        public System.Nullable<int> NoteID1 {
            get {
                return this.noteID1Field;
            }
            set {
                this.noteID1Field = value;
                this.RaisePropertyChanged("NoteID1");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=27)]
        public System.Nullable<int> NoteID2 {
            get {
                return this.noteID2Field;
            }
            set {
                this.noteID2Field = value;
                this.RaisePropertyChanged("NoteID2");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=28)]
        public System.Nullable<int> NoteID3 {
            get {
                return this.noteID3Field;
            }
            set {
                this.noteID3Field = value;
                this.RaisePropertyChanged("NoteID3");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=29)]
        public System.Nullable<int> NoteID4 {
            get {
                return this.noteID4Field;
            }
            set {
                this.noteID4Field = value;
                this.RaisePropertyChanged("NoteID4");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=30)]
        public System.Nullable<int> NoteID5 {
            get {
                return this.noteID5Field;
            }
            set {
                this.noteID5Field = value;
                this.RaisePropertyChanged("NoteID5");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=31)]
        public System.Nullable<int> NoteID6 {
            get {
                return this.noteID6Field;
            }
            set {
                this.noteID6Field = value;
                this.RaisePropertyChanged("NoteID6");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=32)]
        public System.Nullable<int> NoteID7 {
            get {
                return this.noteID7Field;
            }
            set {
                this.noteID7Field = value;
                this.RaisePropertyChanged("NoteID7");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=33)]
        public System.Nullable<int> NoteID8 {
            get {
                return this.noteID8Field;
            }
            set {
                this.noteID8Field = value;
                this.RaisePropertyChanged("NoteID8");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=34)]
        public System.Nullable<int> NoteID9 {
            get {
                return this.noteID9Field;
            }
            set {
                this.noteID9Field = value;
                this.RaisePropertyChanged("NoteID9");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=35)]
        public System.Nullable<int> NoteID10 {
            get {
                return this.noteID10Field;
            }
            set {
                this.noteID10Field = value;
                this.RaisePropertyChanged("NoteID10");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=36)]
        public System.Nullable<int> NoteID11 {
            get {
                return this.noteID11Field;
            }
            set {
                this.noteID11Field = value;
                this.RaisePropertyChanged("NoteID11");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=37)]
        public System.Nullable<int> NoteID12 {
            get {
                return this.noteID12Field;
            }
            set {
                this.noteID12Field = value;
                this.RaisePropertyChanged("NoteID12");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=38)]
        public System.Nullable<int> NoteID_ClassNote {
            get {
                return this.noteID_ClassNoteField;
            }
            set {
                this.noteID_ClassNoteField = value;
                this.RaisePropertyChanged("NoteID_ClassNote");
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
